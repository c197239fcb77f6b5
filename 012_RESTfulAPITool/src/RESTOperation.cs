/*
 * Pairs an OperationDataContract with the absolute URL it was called on and extra key/value
 * parameters, forming one entry of the history that Settings saves and loads. Entries are ordered
 * by operation, then URL, then extra parameters, and an entry can copy itself.
 */
using System;
using System.Collections.Generic;
using TelneRel.WCF;

namespace RESTfulAPITool
{
    public class RESTOperation : IComparable, ICloneable
    {
        public OperationDataContract Operation { get; set; }
        public string AbsoluteUrl { get; set; }
        public Dictionary<string, string> AdditionalParameters { get; set; }
        
        public RESTOperation(OperationDataContract op, string url, Dictionary<string, string> parms)
        {
            this.Operation = op;
            this.AbsoluteUrl = url;
            this.AdditionalParameters = parms;
        }

        public bool IsNullOrEmpty()
        {
            // An entry counts as empty when it has no operation or no URL. SaveHistory skips such
            // entries and Clone returns null for them.
            return (this.Operation == null || String.IsNullOrEmpty(this.AbsoluteUrl));
        }

        #region IComparable Membri di

        public int CompareTo(object obj)
        {
            // A null or non-RESTOperation argument makes this entry sort first (result -1).
            // Otherwise the first non-zero result of the three comparisons decides.
            int iResult = -1;
                
            if(obj == null)
                return iResult;

            RESTOperation other = obj as RESTOperation;
            if (other == null)
                return iResult;

            //compare operations
            iResult = OperationDataContract.Compare(this.Operation, other.Operation);
            if (iResult != 0)
                return iResult;

            //compare absolute urls
            iResult = String.Compare(this.AbsoluteUrl, other.AbsoluteUrl);
            if (iResult != 0)
                return iResult;

            //compare additional parameters
            iResult = OperationDataContract.CompareParameters(this.AdditionalParameters, other.AdditionalParameters);

            other = null;

            return iResult;
        }
    
        #endregion

        #region ICloneable Membri di

        public object Clone()
        {
            RESTOperation clone = null;
            if (this.IsNullOrEmpty())
                return clone;

            OperationDataContract opClone = this.Operation.Clone() as OperationDataContract;

            // The copy gets its own dictionary, empty when the source has none, so adding or
            // removing extra parameters on it leaves the original unchanged.
            Dictionary<string, string> diClone = new Dictionary<string, string>();
            if (this.AdditionalParameters != null)
            {
                foreach (KeyValuePair<string, string> kvp in this.AdditionalParameters)
                    diClone.Add(kvp.Key, kvp.Value);
            }

            clone = new RESTOperation(opClone, this.AbsoluteUrl, diClone);

            opClone = null;
            diClone = null;

            return clone;
        }

        #endregion
    }
}
