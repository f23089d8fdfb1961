/*
 * Holds a static flag and an initialize entry point whose body is empty.
 */
namespace RuntimeInit {
    internal class RuntimeInitializer {
	    private static bool initialized = false;
        internal static void initialize() {
        }
    }
}
