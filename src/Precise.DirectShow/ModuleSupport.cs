/*
 * Declares two exception classes, the second adding a NestedException alongside the usual inner
 * exception. Also declares a Stack subclass whose single static instance collects EventHandler
 * delegates.
 */
using System;
using System.Collections;

namespace CrtImplementationDetails
{
    internal class ModuleLoadException : Exception
    {
        public ModuleLoadException(string message)
            : base(message)
        {
        }

        public ModuleLoadException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }

    internal class ModuleLoadExceptionHandlerException : ModuleLoadException
    {
        public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException)
            : base(message, innerException)
        {
            this.NestedException = nestedException;
        }

        public Exception NestedException { get; }
    }

    internal sealed class ModuleUninitializer : Stack
    {
        internal static ModuleUninitializer _ModuleUninitializer = new ModuleUninitializer();

        /// <summary>
        /// Stack is last-in first-out and non-generic. Push puts the newest handler on top, so
        /// popping returns handlers last-added first, each as an object that needs a cast back to
        /// EventHandler.
        /// </summary>
        internal void AddHandler(EventHandler handler)
        {
            this.Push(handler);
        }
    }

    internal sealed class ThisModule
    {
    }
}
