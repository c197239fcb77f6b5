/*
 * Attribute that tags a code element with a TaltavioPulsarLibrary.ProductCategory value, exposed
 * read-only through Category.
 */
using System;

namespace GalvoRo.TaltavioPulsar.attributes
{
    public class ProductCategoryAttribute : Attribute
    {
        public TaltavioPulsarLibrary.ProductCategory Category { get; }
        public ProductCategoryAttribute(TaltavioPulsarLibrary.ProductCategory productCategory)
        {
            Category = productCategory;
        }
    }
}
