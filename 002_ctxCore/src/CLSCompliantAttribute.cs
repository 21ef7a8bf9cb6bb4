using System;

namespace ctxCore
{
    /// <summary>    
    /// Compliance class for setting the CLS Compliance    
    /// </summary>    
    [AttributeUsage(AttributeTargets.All, Inherited = true, AllowMultiple = false), Serializable, System.Runtime.InteropServices.ComVisible(true)]
    public sealed class CLSCompliantAttribute : Attribute
    {
    }
}
