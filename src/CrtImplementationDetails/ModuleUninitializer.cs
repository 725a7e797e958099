/*
 * Keeps one process-wide stack of cleanup handlers and runs them when the application domain
 * unloads or the process exits. The static constructor builds the shared lock and then the single
 * instance, whose constructor subscribes one callback to both events. AddHandler pushes under that
 * lock, and the callback takes the same lock before calling the handlers.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Security;
using System.Threading;

namespace CrtImplementationDetails
{
	internal class ModuleUninitializer : Stack
	{
        [SecuritySafeCritical]
		internal void AddHandler(EventHandler handler)
		{
			bool lockTaken = false;

			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
				RuntimeHelpers.PrepareConstrainedRegions();
#pragma warning disable 0618
				// lockTaken becomes true only when the lock is really acquired, so the finally
				// block releases it only in that case.
				Monitor.Enter(@lock, ref lockTaken);
#pragma warning restore 0618
				RuntimeHelpers.PrepareDelegate(handler);
				Push(handler);
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(@lock);
				}
			}
		}

		private static Object @lock;

		internal static ModuleUninitializer _ModuleUninitializer;
        
        [SecurityCritical]
		static ModuleUninitializer()
		{
			@lock = new Object();
			_ModuleUninitializer = new ModuleUninitializer();
		}

        [SecuritySafeCritical]
		private ModuleUninitializer()
		{
			EventHandler callback = SingletonDomainUnload;
			AppDomain.CurrentDomain.DomainUnload += callback;
			AppDomain.CurrentDomain.ProcessExit += callback;
		}

		[PrePrepareMethod]
        [SecurityCritical]
		private void SingletonDomainUnload(Object source, EventArgs arguments)
		{
			bool couldLockBeTaken = false;

#pragma warning disable 0618
			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
				RuntimeHelpers.PrepareConstrainedRegions();
				Monitor.Enter(@lock, ref couldLockBeTaken);
				// A Stack enumerates from its top, so the handler added last runs first.
				foreach(EventHandler callback in this)
				{
					callback(source, arguments);
				}
			}
			finally
			{
				if (couldLockBeTaken)
					Monitor.Exit(@lock);
			}
#pragma warning restore 0618
		}
	}

	[Serializable]
	class OpenMPWithMultipleAppdomainsException : Exception
	{
		protected OpenMPWithMultipleAppdomainsException(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}

		public OpenMPWithMultipleAppdomainsException()
			: base()
		{
		}
	}
}
