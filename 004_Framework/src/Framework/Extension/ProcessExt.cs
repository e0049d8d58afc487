/*
 * Finds the process that created a given process by reading Windows performance counters.
 * GetParent takes the process id and finds the counter instance name that belongs to it. It does
 * this by trying each candidate name for processes with the same name until a counter reports that
 * id. That instance name opens a second counter, and its value is loaded as a process with
 * Process.GetProcessById. The internal helpers each wrap one framework call and pass values typed
 * as object, which callers cast back.
 */
using System.Diagnostics;
using System.Linq;
using Framework.Extension;

namespace Framework.Extension
{
    /// <summary>
    /// Extension methods for Process.
    /// </summary>
    public static class ProcessExt
    {
        /// <summary>
        /// Gets the instance name.
        /// </summary>
        /// <param name="pid">The PID.</param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static string GetInstanceName(int pid)
        {
            // Candidate names follow the index: with process name "svc" and three matches, the
            // candidates are "svc", then "svc" plus the resolved separator plus 1, then the same
            // with 2.
            int instanceIndex = 0;
            string instanceName = null;

            string processName = (string)GetProcessName(GetProcessById(pid));
            Process[] startedProcess = (Process[])FindProcessesByName(processName);
            // In this checked block, casting a counter value outside the int range throws
            // OverflowException instead of wrapping.
            checked
            {
                while (instanceIndex < startedProcess.Length)
                {
                    // The bare name is used only at index 0; later indexes append a separator and
                    // the index.
                    instanceName = instanceIndex == 0 ? processName : (string)ConcatObjects(processName, ResolveString(3654), instanceIndex);
                    // The category and counter names come from StringLookup; the using disposes
                    // each counter, including when the loop breaks.
                    using (var counter = new PerformanceCounter((string)ResolveString(6784), (string)ResolveString(6802), instanceName))
                    {
                        // The float counter value is truncated to int and compared with the
                        // requested pid.
                        if ((int)ReadNextValue(counter) == pid)
                        {
                            break;
                        }
                    }

                    instanceIndex = instanceIndex + 1;
                }
            }

            // With no match, the last candidate tried is returned; it stays null only when no
            // process with that name was found.
            return instanceName;
        }

        /// <summary>
        /// Gets the process by instance.
        /// </summary>
        /// <param name="instanceName">Name of the instance.</param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static Process GetProcessByInstance(object instanceName)
        {
            // Same category as the lookup above but a different counter, opened for the instance
            // name found there.
            PerformanceCounter performanceCounter = new PerformanceCounter((string)ResolveString(6784), (string)ResolveString(6826), (string)instanceName);
            Process process;

            // The counter is disposed once its single value has been read and turned into a
            // process id.
            using (performanceCounter)
                process = (Process)GetProcessById(checked((int)ReadNextValue(performanceCounter)));

            return process;
        }

        /// <summary>
        /// Gets the parent process.
        /// </summary>
        /// <param name="process">The process.</param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static Process GetParent(this Process process)
        {
            // Chains id, instance name and creator lookup; each step throws rather than returning
            // null on a missing counter or process.
            return (Process)GetCreatorProcessAsObject(ResolveProcessNameAsObject(GetProcessId(process)));
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static object GetProcessById(int processId)
        {
            // Process.GetProcessById throws ArgumentException when no running process has that id.
            return Process.GetProcessById(processId);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static object GetProcessName(object process)
        {
            return ((Process)process).ProcessName;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static object FindProcessesByName(object processName)
        {
            return Process.GetProcessesByName((string)processName);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static object ResolveString(int id)
        {
            // Resolves counter, category and separator strings by numeric id.
            return Localization.StringLookup.GetString(id);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static object ConcatObjects(object a, object b, object c)
        {
            return string.Concat(a, b, c);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static float ReadNextValue(object counter)
        {
            // Reads one sample from the counter and returns it as a float.
            return ((PerformanceCounter)counter).NextValue();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static int GetProcessId(object process)
        {
            return ((Process)process).Id;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static object ResolveProcessNameAsObject(int processId)
        {
            return GetInstanceName(processId);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static object GetCreatorProcessAsObject(object instanceName)
        {
            return GetProcessByInstance(instanceName);
        }
    }
}
