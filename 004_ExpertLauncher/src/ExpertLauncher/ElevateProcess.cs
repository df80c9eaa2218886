using System.Security.Principal;

namespace ExpertLauncher
{
    /// <summary>
    /// Holds no state; this constructor does nothing.
    /// </summary>
    public class ElevateProcess
    {
        public ElevateProcess()
        {
            
        }
    }
}
