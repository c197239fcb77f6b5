namespace TelneRel.Data.DataSource.Interfaces_Abstract
{
    /// <summary>
    /// DataSource Interface
    /// </summary>
    internal interface IInputDataSource
    {
        /// <summary>
        /// It checks the data source, and changes the internally used file or whatever such as a database,
        /// to the most recent value.
        /// </summary>
        /// <returns>A boolean indicating whether the data source was loaded.</returns>
        bool loadDataSource();
    }
}
