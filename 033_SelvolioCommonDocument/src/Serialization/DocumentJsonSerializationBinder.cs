namespace Selvolio.Common.Document.Serialization
{
    using global::System;
    using global::System.Linq;
    using global::System.Reflection;
    using Newtonsoft.Json.Serialization;

    /// <summary>
    /// Serialization binder for Selvolio.Common.Document.
    /// </summary>
    public class DocumentJsonSerializationBinder : ISerializationBinder
    {
        private readonly Assembly _assembly;

        /// <summary>
        /// Initialize a new instance of the <see cref="DocumentJsonSerializationBinder"/> class.
        /// </summary>
        /// <param name="assembly">The assembly whose types may be bound.</param>
        /// <exception cref="ArgumentNullException">assembly</exception>
        public DocumentJsonSerializationBinder(Assembly assembly)
        {
            _assembly = assembly ?? throw new ArgumentNullException(nameof(assembly));
        }

        /// <inheritdoc />
        public void BindToName(
            Type serializedType,
            out string assemblyName,
            out string typeName)
        {
            // The simple assembly name is written without version, so the JSON does not depend on
            // the assembly version.
            assemblyName = serializedType.Assembly.GetName().Name;
            typeName = serializedType.FullName;
        }

        /// <inheritdoc />
        public Type BindToType(string assemblyName, string typeName)
        {
            // The assembly name from the JSON is ignored, and only types defined in the assembly
            // given to the constructor can be bound. An unknown name returns null.
            return _assembly.DefinedTypes.FirstOrDefault(t => t.FullName.Equals(typeName));
        }
    }
}
