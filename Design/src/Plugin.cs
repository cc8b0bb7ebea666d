using System;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Design
{
    /// <summary>
    /// A plugin that can be displayed in the designer.
    /// </summary>
    public class PluginAttribute : Attribute
    {
        [System.Diagnostics.DebuggerNonUserCode]
        public PluginAttribute()
        {
            
        }
    }
    
    /// <summary>
    /// Services available to the plugin.
    /// </summary>
    public sealed class DesignEnvironment : IServiceProvider
    {
        [System.Diagnostics.DebuggerNonUserCode]
        public DesignEnvironment()
        {
        }

        #region Service Provider

        object IServiceProvider.GetService(Type serviceType)
        {
            // No services are offered, so every request returns null.
            return null;
        }

        public T GetService<T>()
        {
            object service = ((IServiceProvider)this).GetService(typeof(T));
            // A null service yields default(T), so a value-type T gets its zero value rather than
            // throwing on unboxing; a non-null service of the wrong type throws
            // InvalidCastException.
            return service == null ? default(T) : (T)service;
        }

        #endregion
    }
}
