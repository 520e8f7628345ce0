/*
 * Lists serial baud rate choices as consecutive ints from 0, so each member's number is its
 * position.
 */
namespace Common.Enums
{
    //supported Baudrates
    public enum BAUDRATE : int
    { 
        BAUDRATE_9600 = 0,
        BAUDRATE_19200,
        BAUDRATE_38400,
        BAUDRATE_57600,
        BAUDRATE_115200,
        BAUDRATE_ANY,
        BAUDRATE_USE_CURRENT,
        /// <summary>
        /// Comes after ANY and USE_CURRENT, so its value is 7; the numbers do not follow rate
        /// order.
        /// </summary>
        BAUDRATE_230400,
        BAUDRATE_460800,
        BAUDRATE_N5,
        BAUDRATE_N4,
        BAUDRATE_N3,
        BAUDRATE_N2,
        BAUDRATE_N1,
        BAUDRATE_DEFAULT,
        BAUDRATE_P1,
        BAUDRATE_P2
    
    };
}
