using Ninject;
using Ninject.Modules;

namespace Braretix.Emulator.Device.Model.IoC
{
    /// <summary>
    /// BACnet Inversion of Control Kernel for Ninject
    /// </summary>
    public sealed class IoCKernel : StandardKernel
    {
        /// <summary>
        /// Created once when the type is initialized. The private constructor keeps all bindings in
        /// this single kernel.
        /// </summary>
        private static IoCKernel m_Kernel = new IoCKernel();

        /// <summary>
        /// The user kernel
        /// </summary>
        public static IoCKernel Instance => m_Kernel;

        private IoCKernel() : base()
        {
        }
    }
}
