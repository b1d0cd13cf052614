/*
 * Plain data holder with overridable properties: an ID, a version string, two timestamps and an
 * attempt count.
 */
using System;

namespace ixdeMex.Launcher.Services
{
    public class VersionType
    {
        public virtual long ID { get; set; }
        public virtual String Version { get; set; }
        public virtual DateTime Downloaded { get; set; }
        public virtual DateTime LastExecution { get; set; }
        /// <summary>
        /// Defaults to zero, and this class never changes it itself.
        /// </summary>
        public virtual int ExecutionAttempts { get; set; }
    }
}
