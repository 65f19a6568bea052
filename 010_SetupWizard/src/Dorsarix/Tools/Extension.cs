using System;
using System.Reflection;

namespace Dorsarix.Tools
{
    /// <summary>
    /// An instance of a type from a plug-in assembly, whose methods are called by name.
    /// </summary>
    public class Extension : IDisposable
    {
        private object m_instance;

        private Extension(object instance)
        {
            m_instance = instance;
        }

        /// <summary>
        /// False when the assembly can't be loaded or holds no such type.
        /// </summary>
        public static bool TryLoad(string typeName, string assemblyFile, ref Extension extension)
        {
            try
            {
                Type type = Assembly.LoadFrom(assemblyFile).GetType(typeName, true);
                extension = new Extension(Activator.CreateInstance(type));
                return true;
            }
            catch (Exception exception)
            {
                LogFile.WriteLine("Extension", "TryLoad", exception.Message, exception.StackTrace);
                return false;
            }
        }

        public object InvokeMethod(string methodName) => m_instance.GetType().GetMethod(methodName, Type.EmptyTypes).Invoke(m_instance, null);

        public void Dispose()
        {
            (m_instance as IDisposable)?.Dispose();
            m_instance = null;
        }
    }
}
