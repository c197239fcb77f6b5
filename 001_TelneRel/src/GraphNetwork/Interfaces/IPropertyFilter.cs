/*
 * Pairs a filter that supplies a page Type with a page that holds an IFilter.
 */
using System;

namespace TelneRel.GraphNetwork.Interfaces
{
    public interface IPropertyFilter
    {
        Type GetPage();
    }

    public interface IPropertyPage
    {
        IFilter Filter { set; get; }
    }
}
