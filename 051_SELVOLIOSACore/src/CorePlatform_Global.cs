/*
 * Provides a base class for objects that report property changes, a linked record of chained
 * property-change events, and XML serialization helpers that can wrap the XML in symmetric
 * encryption. The serialization overloads all funnel into one stream-based read or write method,
 * and float-array phrases are turned into password strings first. With a non-empty password,
 * writing serializes to memory and then encrypts into the target. Reading with a password tries
 * decryption first and falls back to plain XML. Key and IV both come from a SHA-384 hash of the
 * password, so writer and reader must use the same password. SimpleStreamCryptor repeats that key
 * derivation as an instance class that is marked obsolete as an error.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace SELVOLIO.SA.Core
{
	#region class: ObjectBase
	/// <summary>
	/// Derived classes call NotifyPropertyChanged from their setters. Deriving from
	/// MarshalByRefObject lets instances be used by reference across application-domain boundaries.
	/// </summary>
	[Serializable()]
	public abstract class ObjectBase : MarshalByRefObject, INotifyPropertyChanged
	{
		
		#region CTOR
		/// <summary>
		/// Initializes a new instance of the ObjectBase 
		/// using the default values
		/// </summary>
		protected ObjectBase()
			: base()
		{
		}
		#endregion
		
		#region Property/field
		public const bool DEFAULT_ALLOWRAISEPROPERTYCHANGED = true;
		/// <summary>
		/// Setting this to false suppresses every event from NotifyPropertyChanged, including the
		/// one raised by Tag. Changing the flag itself raises no event.
		/// </summary>
		private bool _allowRaisePropertyChanged = DEFAULT_ALLOWRAISEPROPERTYCHANGED;
		/// <summary>
		/// NonSerialized keeps the tag out of binary serialization, and XmlIgnore on Tag keeps it
		/// out of XML, so a deserialized instance starts with a null tag.
		/// </summary>
		[NonSerialized] private object _tag = null;
		#endregion

		#region INotifyPropertyChanged
		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// CallerMemberName supplies the calling property's name when the argument is omitted. An
		/// explicit null is sent as an empty string.
		/// </summary>
		protected void NotifyPropertyChanged(
			[System.Runtime.CompilerServices.CallerMemberName] string propertyName = "")
		{
			// The event fires only when raising is allowed and at least one handler is attached.
			if (_allowRaisePropertyChanged && PropertyChanged != null)
			{
				PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName ?? ""));
			}
		}
		#endregion

		#region Property.AllowRaisePropertyChanged / Property.Tag
		/// <summary>
		/// Gets the Property.AllowRaisePropertyChanged
		/// </summary>
		[DefaultValue(DEFAULT_ALLOWRAISEPROPERTYCHANGED)]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool AllowRaisePropertyChanged
		{
			get => _allowRaisePropertyChanged;
			set => _allowRaisePropertyChanged = value;
		}

		/// <summary>
		/// Gibt eine optionale, anwendungsspezifische Information an
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		[DefaultValue(null)]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual object Tag
		{
			get => _tag;
			set
			{
				// Both sides are object, so the comparison is by reference. Assigning a new boxed
				// 5 after a boxed 5 still counts as a change and raises the event.
				if (_tag != value)
				{
					_tag = value;
					NotifyPropertyChanged(nameof(Tag));
				}
			}
		}
		#endregion

    }
	#endregion

	#region class: PropertyChangedInfo
	/// <summary>
	/// Repräsentiert eine Information über ein Property-Change-Event
	/// Kann verschachtelt werden
	/// </summary>
	[Serializable()]
	public class PropertyChangedInfo
	{
		/// <summary>
		/// Each instance is one link: the object whose property changed and the property name.
		/// Trigger points to the change that caused this one, and null ends the chain.
		/// </summary>
		private object _source;
		private string _propertyName;
		private PropertyChangedInfo _trigger;

		#region CTOR
		//-------------
		public PropertyChangedInfo(object source, string propertyName, PropertyChangedInfo trigger)
		{
			_source = source;
			_propertyName = propertyName;
			_trigger = trigger;
		}
		#endregion

		#region Properties
		//------------
		public object Source
		{
			get => _source;
		}
		public string PropertyName
		{
			get => _propertyName;
		}
		public PropertyChangedInfo Trigger
		{
			get => _trigger;
		}
		#endregion

		#region Utility
		//---------
		//sucht,wie tief in der Hierarchie,nach einer Source eines bestimmten Types
		public object FindSource(Type type)
		{
			// Matches the exact runtime type only, so an instance of a subclass of type is not
			// returned. Walks the Trigger links until a match or the end of the chain, and each
			// Source visited must be non-null.
			if (_source.GetType() == type)
				return _source;
			else if (_trigger != null)
				return _trigger.FindSource(type);
			else
				return null;
		}
		//sucht,wie tief in der Hierarchie,nach einer PropertyName
		public PropertyChangedInfo FindPropertyName(string propertyName)
		{
			// Uses case-sensitive string equality and returns the first, outermost link that
			// carries the name.
			if (_propertyName == propertyName)
				return this;
			else if (_trigger != null)
				return _trigger.FindPropertyName(propertyName);
			else
				return null;
		}
		//liefert jenes Trigger-Object, dessen 'Source' object-identisch ist als der übergebene Parameter
		//wenn der übergebene Paramter aber '==null' ist, dann wird jenes Trigger-Object, das das 'Source'='null' hat
		//zurückgeliefert, selbst wenn es gar nicht existiert (also der Parameter-Source=null wird dann quasi "untergeschoben")
		public PropertyChangedInfo FindTrigger(object source)
		{
			// Compares sources by reference. When nothing matches and source is null, the last
			// link is returned: for A -> B -> C with no null sources, FindTrigger(null) yields C.
			if (_source == source)
				return this;
			else if (_trigger != null)
				return _trigger.FindTrigger(source);
			else if (source == null)
				return this;
			else
				return null;
		}
		//
		//--------------
		public override string ToString()
		{
			// Writes one line per link, indented three spaces per level of depth. A Total change
			// on an Order caused by a Price change on a Line gives "Order.Total", then a new line
			// with three spaces and "Line.Price".
			var sb = new StringBuilder();
			var trigger = this;
			for (var i = 0; trigger != null; trigger = trigger.Trigger, i++)
			{
				if (i > 0)
				{
					sb.Append("\r\n");
					sb.Append(' ', i * 3);
				}
				sb.Append(trigger.Source.GetType().Name);
				sb.Append(".");
				sb.Append(trigger.PropertyName);
			}
			return sb.ToString();
		}
		#endregion
	}
	#endregion

	#region class: SerializerHelper
	/// <summary>
	/// Stateless static helpers. Each overload fills in defaults and forwards to a more complete
	/// overload.
	/// </summary>
	public class SerializerHelper
	{
		#region Deserialize
		public static T Deserialize<T>(string file)
		{
			return Deserialize<T>(file, "");
		}
		public static T Deserialize<T>(string file, string password)
		{
			return Deserialize<T>(file, password, null);
		}
		/// <summary>
		/// This overload has no new() constraint, so a missing or empty file yields default(T),
		/// which is null for reference types.
		/// </summary>
		public static T Deserialize<T>(string file, string password, Type[] extraTypes)
		{
			T result = default(T);
			if (File.Exists(file))
			{
				using (FileStream stream = File.OpenRead(file))
				{
					result = DeserializeInternal<T>(stream, password, extraTypes, result);
				}
			}
			return result;
		}

		/// <summary>
		/// Each float is truncated to a char, so {65f, 66.9f} becomes the password "AB". A null
		/// phrase array throws inside Select.
		/// </summary>
		public static T Deserialize<T>(string file, float[] phrase, bool newIfFileNotFound)
			where T : class, new()
		{
			return Deserialize<T>(file, new string(phrase.Select(c => (char)c).ToArray()), null, newIfFileNotFound);
		}
		public static T Deserialize<T>(string file, string password, bool newIfFileNotFound)
			where T : class, new()
		{
			return Deserialize<T>(file, password, null, newIfFileNotFound);
		}
		public static T Deserialize<T>(string file, float[] phrase, Type[] extraTypes, bool newIfFileNotFound)
			where T : class, new()
		{
			return Deserialize<T>(file, new string(phrase.Select(c => (char)c).ToArray()), extraTypes, newIfFileNotFound);
		}
		/// <summary>
		/// With newIfFileNotFound true, a missing file yields new T(). An existing but empty file
		/// also yields new T(), because the stream overload receives the same flag as its default.
		/// </summary>
		public static T Deserialize<T>(string file, string password, Type[] extraTypes, bool newIfFileNotFound)
			where T : class, new()
		{
			T result = newIfFileNotFound ? new T() : default(T);
			if (File.Exists(file))
			{
				using (FileStream stream = File.OpenRead(file))
				{
					result = Deserialize<T>(stream, password, extraTypes, newIfFileNotFound);
				}
			}
			return result;
		}

		public static T Deserialize<T>(Stream sourceStream, float[] phrase, bool newIfStreamNull)
			where T : class, new()
		{
			return Deserialize<T>(sourceStream, new string(phrase.Select(c => (char)c).ToArray()), null, newIfStreamNull);
		}
		public static T Deserialize<T>(Stream sourceStream, string password, bool newIfStreamNull)
			where T : class, new()
		{
			return Deserialize<T>(sourceStream, password, null, newIfStreamNull);
		}
		public static T Deserialize<T>(Stream sourceStream, float[] phrase, Type[] extraTypes, bool newIfStreamNull)
			where T : class, new()
		{
			return Deserialize<T>(sourceStream, new string(phrase.Select(c => (char)c).ToArray()), extraTypes, newIfStreamNull);
		}
		/// <summary>
		/// A null or empty stream returns new T() or null depending on newIfStreamNull. The stream
		/// must support Length and Position, because DeserializeInternal reads both.
		/// </summary>
		public static T Deserialize<T>(Stream sourceStream, string password, Type[] extraTypes, bool newIfStreamNull)
			where T : class, new()
		{
			Stream _sourceStream = sourceStream;
			string _password = password;
			Type[] _extraTypes = extraTypes;
			T _defaultValue = newIfStreamNull ? new T() : default(T);
			return DeserializeInternal<T>(_sourceStream, _password, _extraTypes, _defaultValue);
		}

		private static T DeserializeInternal<T>(Stream sourceStream, string password, Type[] extraTypes, T defaultValue)
		{
			T result = defaultValue;
			Exception exception = null;

			string tempFileName = Util.GetTempFileName(Util.GetTempDirectory());
			// 1024 * 500000 = 512,000,000 bytes. A 600,000,000-byte source is decrypted into the
			// temporary file instead of memory.
			int MaxMemoryStreamSize = 1024 * 500000;			// in Bytes (500 MB)
			bool useFile = false;

			// A null or zero-length stream skips all work and returns defaultValue.
			if (sourceStream != null && sourceStream.Length > 0)
			{
				var serializer = extraTypes != null ? new XmlTextSerializer(typeof(T), extraTypes) : new XmlTextSerializer(typeof(T)); ;

				// Remembered so the plain-XML fallback can rewind after a decryption attempt has
				// consumed the stream.
				long startPos = sourceStream.Position;
				try
				{
					useFile = sourceStream.Length > MaxMemoryStreamSize;
					using (Stream targetStream =
						(!useFile) ? (Stream)new MemoryStream((int)sourceStream.Length) : (Stream)new FileStream(tempFileName, FileMode.Create))
					{
						// Decryption is tried only when a password is given. If it fails, Decrypt
						// returns false and sets exception, and control falls to the plain branch,
						// so a file written without a password still loads when a password is
						// supplied.
						if (!string.IsNullOrEmpty(password) && SerializerStreamCryptor.Decrypt(sourceStream, targetStream, password, out exception))
						{
							// Decryption OK
							targetStream.Position = 0;
							result = (T)serializer.Deserialize(targetStream);
						}
						else
						{
							try
							{
								// Without password
								sourceStream.Position = startPos;
								result = (T)serializer.Deserialize(sourceStream);
							}
							catch (Exception deserializationException)
							{
								// If the plain parse also fails, the decryption error is
								// preferred, so a wrong password surfaces as the invalid-password
								// message rather than an XML error.
								throw exception ?? deserializationException;
							}
						}
					}
				}
				finally
				{
					// Runs even when deserialization throws, so the temporary file is removed on
					// both the success and failure paths.
					if (useFile)
					{
						// TempFile löschen
						if (File.Exists(tempFileName))
						{
							Util.DeleteFile(tempFileName);
						}
					}
				}
			}
			return result;
		}

		public static T DeserializeFromString<T>(string sourceString, float[] phrase, bool newIfStringNullOrEmpty)
			where T : class, new()
		{
			return DeserializeFromString<T>(sourceString, new string(phrase.Select(c => (char)c).ToArray()), null, newIfStringNullOrEmpty);
		}
		public static T DeserializeFromString<T>(string sourceString, string password, bool newIfStringNullOrEmpty)
			where T : class, new()
		{
			return DeserializeFromString<T>(sourceString, password, null, newIfStringNullOrEmpty);
		}
		public static T DeserializeFromString<T>(string sourceString, float[] phrase, Type[] extraTypes, bool newIfStringNullOrEmpty)
			where T : class, new()
		{
			return DeserializeFromString<T>(sourceString, new string(phrase.Select(c => (char)c).ToArray()), extraTypes, newIfStringNullOrEmpty);
		}
		/// <summary>
		/// The string is read as UTF-8 bytes. With newIfStringNullOrEmpty true, a null or empty
		/// string gives new T().
		/// </summary>
		public static T DeserializeFromString<T>(string sourceString, string password, Type[] extraTypes, bool newIfStringNullOrEmpty)
			where T : class, new()
		{
			T result = newIfStringNullOrEmpty ? new T() : default(T);
			if (!string.IsNullOrEmpty(sourceString))
			{
				using (MemoryStream sourceStream = new MemoryStream(Encoding.UTF8.GetBytes(sourceString)))
				{
					result = Deserialize<T>(sourceStream, password, extraTypes, newIfStringNullOrEmpty);
				}
			}
			return result;
		}
		#endregion

		#region Serialize
		public static void Serialize<T>(T data, string file, float[] phrase)
		{
			Serialize<T>(data, file, phrase, null);
		}
		public static void Serialize<T>(T data, string file, string password)
		{
			Serialize(data, file, password, null);
		}
		public static void Serialize<T>(T data, string file, float[] phrase, Type[] extraTypes)
		{
			Serialize(data, file, new string(phrase.Select(c => (char)c).ToArray()), extraTypes);
		}
		/// <summary>
		/// FileMode.Create truncates any existing file. FileShare.None keeps other readers and
		/// writers out until the write ends, and the buffer is 4096 * 4 = 16 KB.
		/// </summary>
		public static void Serialize<T>(T data, string file, string password, Type[] extraTypes)
		{
			if (string.IsNullOrEmpty(file))
				throw new ArgumentNullException("file");

			// Path/File
			string _path = Path.GetDirectoryName(file);
			// Path.GetDirectoryName returns an empty string for a bare file name, which means the
			// current directory, so nothing needs creating.
			if (!string.IsNullOrEmpty(_path) && !Directory.Exists(_path))
				Directory.CreateDirectory(_path);

			using (FileStream fs = new FileStream(file, FileMode.Create, FileAccess.Write, FileShare.None, 4096 * 4, FileOptions.None))
			{
				Serialize(data, fs, password, extraTypes);
			}
		}

		public static void Serialize<T>(T data, Stream targetStream, float[] phrase)
		{
			Serialize<T>(data, targetStream, phrase, null);
		}
		public static void Serialize<T>(T data, Stream targetStream, string password)
		{
			Serialize<T>(data, targetStream, password, null);
		}
		public static void Serialize<T>(T data, Stream targetStream, float[] phrase, Type[] extraTypes)
		{
			Serialize(data, targetStream, new string(phrase.Select(c => (char)c).ToArray()), extraTypes);
		}
		public static void Serialize<T>(T data, Stream targetStream, string password, Type[] extraTypes)
		{
			if (targetStream == null)
				throw new ArgumentNullException("targetStream");

			Exception exception;
			XmlTextSerializer serializer = extraTypes != null ? new XmlTextSerializer(typeof(T), extraTypes) : new XmlTextSerializer(typeof(T));
			bool isEncrypted = !string.IsNullOrEmpty(password);
			// Encryption needs the complete XML first. It is serialized into memory, rewound, and
			// then streamed through the cryptor into the target.
			if (isEncrypted)
			{
				using (MemoryStream ms = new MemoryStream())
				{
					serializer.Serialize(ms, data);
					ms.Position = 0;
					// Encrypt reports only CryptographicException through exception; other errors
					// propagate directly.
					if (!SerializerStreamCryptor.Encrypt(ms, targetStream, password, out exception))
						throw exception;
				}
			}
			else
			{
				serializer.Serialize(targetStream, data);
			}

			// flush: (Knallt meist, wenn z.B. der Stream im Filesystem blockiert ist
			//			Da haben wir Zugriffsfehler, aber der Stream + die Datei scheinen trotzdem danach nutzbar zu sein
			// => deshalb bei Flush Fehler ignorieren
			try
			{
				targetStream.Flush();
			}
			catch { }
		}
		#endregion

		#region SerializeToString
		public static string SerializeToString<T>(T data, float[] phrase)
		{
			return SerializeToString<T>(data, phrase, null);
		}
		public static string SerializeToString<T>(T data, string password)
		{
			return SerializeToString<T>(data, password, null);
		}
		public static string SerializeToString<T>(T data, float[] phrase, Type[] extraTypes)
		{
			return SerializeToString(data, new string(phrase.Select(c => (char)c).ToArray()), extraTypes);
		}
		/// <summary>
		/// Returns the serialized bytes decoded as UTF-8. DeserializeFromString reverses this by
		/// encoding the string back to UTF-8.
		/// </summary>
		public static string SerializeToString<T>(T data, string password, Type[] extraTypes)
		{
			string result = "";
			byte[] serialized = SerializeToByteArrayInternal(data, password, extraTypes);
			if (serialized != null)
			{
				result = Encoding.UTF8.GetString(serialized);
			}
			return result;
		}
		#endregion

		#region SerializeToByteArray
		/// <summary>
		/// Obsolete with the error flag, so any call to these overloads fails to compile.
		/// SerializeToByteArrayInternal carries the same body for use inside this class.
		/// </summary>
		[Obsolete("Wird nicht mehr verwendet", true)]
		public static byte[] SerializeToByteArray<T>(T data)
		{
			return SerializeToByteArray(data, "");
		}
		[Obsolete("Wird nicht mehr verwendet", true)]
		public static byte[] SerializeToByteArray<T>(T data, float[] phrase)
		{
			return SerializeToByteArray<T>(data, phrase, null);
		}
		[Obsolete("Wird nicht mehr verwendet", true)]
		public static byte[] SerializeToByteArray<T>(T data, string password)
		{
			return SerializeToByteArray<T>(data, password, null);
		}
		[Obsolete("Wird nicht mehr verwendet", true)]
		public static byte[] SerializeToByteArray<T>(T data, float[] phrase, Type[] extraTypes)
		{
			return SerializeToByteArray(data, new string(phrase.Select(c => (char)c).ToArray()), extraTypes);
		}
		[Obsolete("Wird nicht mehr verwendet", true)]
		public static byte[] SerializeToByteArray<T>(T data, string password, Type[] extraTypes)
		{
			byte[] result = null;
			using (MemoryStream tempStream = new MemoryStream())
			{
				Serialize(data, tempStream, password, extraTypes);
				result = tempStream.ToArray();
			}
			return result;
		}
		/// <summary>
		/// Serializes into a memory stream and returns its whole content; the optional encryption
		/// is applied by Serialize.
		/// </summary>
		private static byte[] SerializeToByteArrayInternal<T>(T data, string password, Type[] extraTypes)
		{
			byte[] result = null;
			using (MemoryStream tempStream = new MemoryStream())
			{
				Serialize(data, tempStream, password, extraTypes);
				result = tempStream.ToArray();
			}
			return result;
		}
		#endregion

		#region Private class: SerializerStreamCryptor
		/// <summary>
		/// Verschlüsselung des Serializer-Streams
		/// </summary>
		static class SerializerStreamCryptor
		{
			public static bool Encrypt(Stream inputStream, Stream outputStream, string phrase, out Exception exception)
			{
				return Transform(inputStream, outputStream, CryptorTransformType.ENCRYPT, phrase, out exception);
			}

			public static bool Decrypt(Stream inputStream, Stream outputStream, string phrase, out Exception exception)
			{
				return Transform(inputStream, outputStream, CryptorTransformType.DECRYPT, phrase, out exception);
			}

			/// <summary>
			/// SHA-384 yields 48 bytes, exactly enough for a 32-byte key followed by a 16-byte IV,
			/// so the same passphrase always gives the same key and IV. Encoding.ASCII replaces
			/// non-ASCII characters with '?' before hashing.
			/// </summary>
			private static void GenerateKey(string passPhrase, out byte[] key, out byte[] iv)
			{
				// Define sizes of byte array returned (in bytes).
				// The maximum key size is 256 bits under Rijndael.
				int keySize = 32;		// 256 bits
				int ivSize = 16;		// 128 bits, Rijndael blocksize default value

				// Preset out-variables:
				key = new byte[keySize];
				iv = new byte[ivSize];

				// Convert our passphrase to a byte array:
				byte[] passPhraseBytes = Encoding.ASCII.GetBytes(passPhrase);

				// Generate a 384-bit hash from the passphrase.
				SHA384Managed sha384 = new SHA384Managed();
				sha384.ComputeHash(passPhraseBytes);
				byte[] hash = sha384.Hash;

				// The first 32 bytes from the hash are used for the key
				for (int i = 0; i < keySize; i++)
				{
					key[i] = hash[i];
				}

				// The next 16 bytes from the hash are used for the init vector
				for (int i = keySize; i < keySize + ivSize; i++)
				{
					iv[i - keySize] = hash[i];
				}
			}

			/// <summary>
			/// Streams the input through a CryptoStream in 4096-byte chunks until Read returns 0.
			/// The final zero-length Write changes nothing.
			/// </summary>
			private static bool Transform(Stream inputStream, Stream outputStream,
				CryptorTransformType transformType, string phrase, out Exception exception)
			{
				bool result = false;

				CryptoStream cs;
				ICryptoTransform ct = null;
				byte[] bytes = new byte[4096];
				byte[] arrIV = null;
				byte[] arrKey = null;
				exception = null;

				try
				{
					GenerateKey(phrase, out arrKey, out arrIV);

					using (RijndaelManaged rijndaelManaged = new RijndaelManaged())
					{
						rijndaelManaged.Key = arrKey;
						rijndaelManaged.IV = arrIV;
						ct = transformType == CryptorTransformType.ENCRYPT
									? rijndaelManaged.CreateEncryptor()
									: rijndaelManaged.CreateDecryptor();
						// The CryptoStream is never disposed, so outputStream stays open for the
						// caller to flush, rewind or read.
						cs = new CryptoStream(outputStream, ct, CryptoStreamMode.Write);
						int reads;
						do
						{
							reads = inputStream.Read(bytes, 0, 4096);
							cs.Write(bytes, 0, reads);
						}
						while (reads != 0);
						// When encrypting, this writes the final padded block. When decrypting, a
						// wrong key usually shows up here as a padding error.
						cs.FlushFinalBlock();

						result = true;
					}
				}
				catch (CryptographicException)
				{
					// Every CryptographicException, in either direction, is reported as an
					// invalid-password failure. Exceptions of other types are not caught and
					// propagate.
					exception = new CryptographicException("Decryption failed (invalid password)!");
				}

				return result;
			}
		}
		#endregion
	}
	#endregion

	#region class: SimpleStreamCryptor
	/// <summary>
	/// Obsolete with the error flag, so any use fails to compile. Key and IV are derived at
	/// construction and again whenever Phrase is set, using the same SHA-384 split as
	/// SerializerStreamCryptor, so both classes produce the same output for a given phrase.
	/// </summary>
	[Obsolete("Bitte gleichnamige Klasse aus 'SELVOLIO.SA.Central.Crypto' verenden",true)]
	public class SimpleStreamCryptor
	{
		//Configuration Settings
		private byte[] _IV;
		/// <summary>
		/// Together with _IV, holds the values derived from _phrase; both are replaced as a pair by
		/// GenerateKey.
		/// </summary>
		private byte[] _key;
		private string _phrase = "";

		public SimpleStreamCryptor(string passPhrase)
		{
			_phrase = passPhrase;
			GenerateKey(_phrase);
		}

		public string Phrase
		{
			get => _phrase;
			set 
			{ 
				_phrase = value;
				// Regenerating here keeps the key and IV in step with the phrase. A null phrase
				// throws from Encoding.ASCII.GetBytes.
				GenerateKey(_phrase);
			}
		}

		public bool Encrypt(Stream inputStream, Stream outputStream, out Exception exception)
		{
			return Transform(inputStream, outputStream,
					CryptorTransformType.ENCRYPT, out exception);
		}

		public bool Decrypt(Stream inputStream, Stream outputStream, out Exception exception)
		{
			return Transform(inputStream, outputStream,
					CryptorTransformType.DECRYPT, out exception);
		}

		private void GenerateKey(string passPhrase)
		{
			// Define sizes of byte array returned (in bytes).
			// The maximum key size is 256 bits under Rijndael.
			int keySize = 256 / 8;	// 32 bytes for 256 bits
			int ivSize = 16;		// 128 bits, Rijndael blocksize default value

			// Preset out-variables:
			_key = new byte[keySize];
			_IV = new byte[ivSize];

			// Convert our passphrase to a byte array:
			byte[] passPhraseBytes =
				System.Text.Encoding.ASCII.GetBytes(passPhrase);

			// Generate a 384-bit hash from the passphrase.
			SHA384Managed sha384 = new SHA384Managed();
			sha384.ComputeHash(passPhraseBytes);
			byte[] hash = sha384.Hash;

			// The first 32 bytes from the hash are used for the key
			for (int i = 0; i < keySize; i++) _key[i] = hash[i];

			// The next 16 bytes from the hash are used for the init vector
			for (int i = keySize; i < keySize + ivSize; i++) _IV[i - keySize] = hash[i];
		}

		/// <summary>
		/// Uses the current key and IV. If Phrase changes between Encrypt and Decrypt, decryption
		/// fails with the invalid-password exception.
		/// </summary>
		private bool Transform(Stream inputStream, Stream outputStream,
			CryptorTransformType transformType, out Exception exception)
		{
			bool result = false;

			CryptoStream cs;
			System.Security.Cryptography.ICryptoTransform ct = null;
			byte[] bytes = new byte[4096];
			exception = null;

			try
			{
				using (RijndaelManaged rijndaelManaged = new RijndaelManaged())
				{
					rijndaelManaged.Key = _key;
					rijndaelManaged.IV = _IV;
					ct = transformType == CryptorTransformType.ENCRYPT
								? rijndaelManaged.CreateEncryptor()
								: rijndaelManaged.CreateDecryptor();
					cs = new CryptoStream(outputStream, ct, CryptoStreamMode.Write);
					int reads;

					do
					{
						reads = inputStream.Read(bytes, 0, 4096);
						cs.Write(bytes, 0, reads);
					}
					while (reads != 0);
					cs.FlushFinalBlock();

					result = true;
				}
			}
			catch (CryptographicException)
			{
				exception = new CryptographicException("Decryption failed (invalid password)!");
			}

			return result;
		}

		/// <summary>
		/// Same loop as Transform, but with AesManaged. AES has a fixed 128-bit block, so the
		/// 16-byte IV fits and the 32-byte key selects AES-256. With default CBC and PKCS7 on both,
		/// its output matches the Rijndael transform for the same key and IV.
		/// </summary>
		private bool Transform_AES(Stream inputStream, Stream outputStream,
			CryptorTransformType transformType, out Exception exception)
		{
			bool result = false;

			CryptoStream cs = null;
			System.Security.Cryptography.ICryptoTransform ct = null;
			byte[] bytes = new byte[4096];
			exception = null;

			try
			{
				using (AesManaged aesManaged = new AesManaged())
				{
					aesManaged.Key = _key;
					aesManaged.IV = _IV;
					ct = transformType == CryptorTransformType.ENCRYPT
								? aesManaged.CreateEncryptor()
								: aesManaged.CreateDecryptor();
					cs = new CryptoStream(outputStream, ct, CryptoStreamMode.Write);
					int reads;

					do
					{
						reads = inputStream.Read(bytes, 0, 4096);
						cs.Write(bytes, 0, reads);
					}
					while (reads != 0);
					cs.FlushFinalBlock();

					result = true;
				}
			}
			catch (CryptographicException)
			{
				exception = new CryptographicException("Decryption failed (invalid password)!");
			}

			return result;
		}
	}
	#endregion
}
