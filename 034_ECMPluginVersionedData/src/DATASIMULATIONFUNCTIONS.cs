using System.Xml.Schema;
using System.Xml.Serialization;



namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Lists the different functions that can assigned to the simulation data class.  The enum values
    /// correlate to XSD values in the data.xsd file.  The documention in the XSD can be found in the
    /// user documentation.
    /// </summary>
    public enum DATASIMULATIONFUNCTIONS
    {
        /// <summary>
        /// Numbering starts at 1 and the following members are 2 to 5. These match the XSD values,
        /// so reordering or inserting members changes what the data means.
        /// </summary>
        PERIODIC_VALUE_SET = 1,
        PERIODIC_ACCUM,
        PERIODIC_RANDOM,
        VALUE_SET_ON_READ,
        ACCUM_ON_READ,
    }
}
