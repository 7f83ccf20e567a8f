/*
 * Exposes a fixed version string as a compile-time constant.
 */
namespace zenviTor
{
    public class NSBase
    {
        /// <summary>
        /// Callers compile this value in, so changes require rebuilding them.
        /// </summary>
        public const string VER = "1.0.0";
    }
}
