using System.Collections.Generic;

namespace SHHuaweiSms
{
    /// <summary>
    /// Std interface that is required for huawei api object
    /// </summary>
    public interface IHuaweiApiObject
    {
        /// <summary>
        /// Returns the Annotations Collections
        /// </summary>
        Dictionary<string, string> Annotations{get;set;}
    }
}
