using Microsoft.VisualBasic.ApplicationServices;

namespace Registration.My
{
    // Info describes the program that uses the library (its entry assembly), whose startup entry is
    // named after it.
    internal static class MyProject
    {
        public static readonly ApplicationBase Application = new ApplicationBase();
    }
}
