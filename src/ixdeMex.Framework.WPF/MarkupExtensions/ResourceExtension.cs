using System;
using System.Reflection;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    /// <summary>
    /// Exception raised when a resource cannot be provided
    /// </summary>
    public class ResourceException : Exception
    {
        /// <summary>
        /// Thrown in place of any failure while looking up a resource.
        /// </summary>
        private string _ResourceName;
        /// <summary>
        /// Gets the name of the resource that came back empty
        /// </summary>
        public string ResourceName
        {
            get { return this._ResourceName; }
        }

        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        /// <param name="resourceName"></param>
        public ResourceException(string resourceName) : base(string.Format("Could not find resource named '{0}' in Application Resources", resourceName))
        {
            this._ResourceName = resourceName;
        }
    }

    /// <summary>
    /// Markup for providing a resource binding
    /// </summary>
	public class ResourceExtension : MarkupExtension
    {
        /// <summary>
        /// Gets the resource manager for the executing Application
        /// </summary>
		protected ResourceManager ResourceManager
        {
            get
            {
                // The ResourceManager is created on first use and cached per extension instance,
                // so each instance builds its own.
                if (object.ReferenceEquals(this._ResourceManager, null))
                {
                    if (object.ReferenceEquals(Application.Current, null))
                    {
                        throw new InvalidOperationException("ResourceExtension cannot be used when Application.Current is null");
                    }
                    else
                    {
                        var assembly = Application.Current.GetType().Assembly;
                        // The resources come from the running application's assembly, not this
                        // library. Assembly "MyApp" gives base name "MyApp.Resources".
                        var resourceName = assembly.GetName().Name + ".Resources";
                        this._ResourceManager = new ResourceManager(resourceName, assembly);
                    }
                }
                return this._ResourceManager;
            }
        }

        private ResourceManager _ResourceManager;

        private string _Name;
        /// <summary>
        /// Gets / Sets the name of the resource
        /// </summary>
		public string Name
        {
            get { return this._Name; }
            set
            {
                // Null is rejected, but an empty name is accepted.
                if (object.ReferenceEquals(value, null))
                {
                    throw new ArgumentNullException("value");
                }
                this._Name = value;
            }
        }

        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        public ResourceExtension() : base()
        {
            // EMPTY
        }

        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        /// <param name="name"></param>
        public ResourceExtension(string name) : this()
        {
            if (object.ReferenceEquals(name, null))
            {
                throw new ArgumentNullException("name");
            }
            this._Name = name;
        }

        /// <summary>
        /// Provides the value to the binding
        /// </summary>
        /// <param name="serviceProvider"></param>
        /// <returns></returns>
		public override object ProvideValue(IServiceProvider serviceProvider)
        {
            // The parameterless constructor leaves Name null, so its presence is only checked
            // here.
            if (object.ReferenceEquals(this._Name, null))
            {
                throw new InvalidOperationException("ResourceExtension: Name is required");
            }
            else
            {
                try
                {
                    // GetString returns null for an unknown key rather than throwing. A missing
                    // resource set, or a null Application.Current from ResourceManager, throws
                    // inside this try and is replaced by ResourceException.
                    return this.ResourceManager.GetString(this.Name);
                }
                catch (Exception ex)
                {
                    // Only the name reaches the new exception; the original is not attached as its
                    // inner exception.
                    ProjectData.SetProjectError(ex);
                    throw new ResourceException(this.Name);
                }
            }
        }
    }
}
