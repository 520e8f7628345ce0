namespace Common.Enums
{
    //supported ports
    public enum COMPORT : int
    { 
        COM1 = 0,
        COM2,
        COM3,
        COM4,
        /// <summary>
        /// COM5 is 105 rather than 4; COM4 already holds 3, so code must not assume the port values
        /// are contiguous.
        /// </summary>
        COM5 = 105 // serv app ignores J1708.
    };
}
