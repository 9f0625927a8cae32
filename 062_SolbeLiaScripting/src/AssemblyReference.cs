using System;
using System.IO;
using System.Reflection;

namespace SolbeLia.Scripting {
	/// <summary>
	/// The script will typically reference some assemblies.
	/// </summary>
    public class AssemblyReference {
        /// <summary>
		/// Retrieves the name of the referenced assembly.
		/// </summary>
        public string FullName { get; set; }

        /// <summary>
		/// Retrieves the fully qualified location of the referenced
		/// assembly.
		/// </summary>
        public string Location { get; set; }

        /// <summary>
		/// Builds the referenced assembly's full name and location
		/// from  name and location deconstructed its system pieces.
		/// </summary>
		/// <param name="fullName">The assembly name.</param>
		/// <param name="location">The assembly location, may be unqualified [just name and ext]</param>
		/// <param name="defaultLocation">A default location to prepend to the assembly's location.</param>
		public AssemblyReference(string fullName, string location, string defaultLocation) {
			// Note, the fullName is not processed for location
			// if the user wants a fully qualified assembly, the
			// location value simply should not have a leading directory.
			this.FullName = fullName;

			// if the default location is not set, then defaultLocation 
			// should use the directory of the assembly that contains the class
			// AssemblyReference
			if (string.IsNullOrEmpty(defaultLocation)) {
				// Assembly.Location is empty for an assembly loaded from bytes, so the directory
				// of this assembly may be unknown and the default becomes an empty string.
				string assemblyLocation = this.GetType().Assembly.Location;
				defaultLocation = string.IsNullOrEmpty(assemblyLocation)
					? string.Empty
					: Path.GetDirectoryName(assemblyLocation) ?? string.Empty;
			}

			// make sure that the defaultLocation has a trailing delimiter
			if (!defaultLocation.EndsWith(Path.DirectorySeparatorChar.ToString())) {
				// The separator is appended even to an empty default, so an empty default turns a
				// bare name like "a.dll" into a rooted path such as "\a.dll".
				defaultLocation += Path.DirectorySeparatorChar.ToString();
			}

			// if the location is empty or the path, assume using the 
			// default location.
			if (!string.IsNullOrEmpty(location)) {
				// Only a bare file name gets the default directory; any location that already
				// carries a directory part, relative or absolute, is kept unchanged.
				if (string.IsNullOrEmpty(Path.GetDirectoryName(location))) {
					location = defaultLocation + location;
				}
			}
			
            // A null or empty location is stored as given rather than being replaced with the
            // default directory.
            this.Location = location;
		}

		/// <summary>
		/// Builds this instances properties 
		/// </summary>
		/// <param name="assembly"></param>
		public AssemblyReference(Assembly assembly) {
			//Build this instance from the assembly.
			this.FullName = assembly.FullName;
			// For an assembly loaded from bytes, Location is an empty string, so ToString still
			// shows FullName here.
			this.Location = assembly.Location;
		}

		/// <summary>
		/// Shows the full name.
		/// </summary>
		/// <returns></returns>
        public override string ToString() {
            // Location is shown only when FullName is null or empty, as happens with the
            // three-argument constructor if no name is passed.
            return string.IsNullOrEmpty(FullName)
                ? Location
                : FullName;
        } 
	}
}
