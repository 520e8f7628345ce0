namespace Common.Enums
{
    /// <summary>
    /// Security Levels that may be unlocked
    /// via PID configuration
    /// </summary>
    public enum Security
    {
        /// <summary>
        /// The values are not contiguous: Secure is 0x0F, so a range check from None to Factory
        /// leaves it out.
        /// </summary>
        None            = 0x00,
        ServiceTool     = 0x01,
        Customer        = 0x02,
        Factory         = 0x03,
        Secure = 0x0F
    };
}
