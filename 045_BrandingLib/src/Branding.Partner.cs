/*
 * Loads a .resources file, optionally DES-encrypted, once in the constructor and serves its
 * entries as branding text, integers, colours and images, each with a caller-supplied fallback.
 * The constructor resolves the path, reads the whole file into memory, copies each entry's text
 * into dic and derives Id from it. GetText, GetInteger and GetColor read only dic, while GetImage
 * reads raw bytes from the still-open ResourceReader, so Unload or Dispose affects only images.
 * Failures are reported through Common.DealError or swallowed, and these getters fall back to
 * their defaults.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Runtime.Serialization;
using System.Security.Cryptography;
using System.Text;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using UCClient.Interfaces;
using UCClient;

namespace BrandingLib
{
	public class Branding : IBranding
	{
		private string Logid = "ID";

		private string _brandingId = "unknown";

		/// <summary>
		/// DecryptFile uses the ASCII bytes of this string as both key and IV, and DES takes
		/// exactly 8 bytes, so it must stay 8 ASCII characters.
		/// </summary>
		private string sKey = "CHANGEME";

		/// <summary>
		/// Kept open after construction because GetImage reads image bytes from it rather than from
		/// dic.
		/// </summary>
		private ResourceReader rr;

		/// <summary>
		/// Keys are case-sensitive, so the getters try both the given name and its upper-case form.
		/// </summary>
		public Dictionary<string, string> dic = new Dictionary<string, string>();

		private bool _disabled;

		/// <summary>
		/// Key names, not values; their entries build Id only when no "ID" entry exists.
		/// </summary>
		private static string company = "PARTNERID";

		private static string brand = "APPLICATIONDISPLAYNAME";

		public bool Disabled
		{
			get
			{
				return _disabled;
			}
			set
			{
				_disabled = value;
			}
		}

		public string Id
		{
			get
			{
				return _brandingId;
			}
			set
			{
				_brandingId = value;
			}
		}

		public Branding() : this("Branding.Resources")
		{
		}

		public Branding(string resfile, bool encryted = false)
		{
			string input = "";
			try
			{
				// A name containing a backslash is taken as a full path and used only if the file
				// exists; otherwise input stays empty and loading fails and is reported. Any other
				// name is looked up in this assembly's folder.
				if (resfile.Contains("\\"))
				{
					if (File.Exists(resfile)) input = resfile;
				}
				else
				{
					input = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), resfile);
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Common.DealError(string.Format("@ {0}.{1} {2}", Id, "Constructor", ex.Message));
				ProjectData.ClearProjectError();
			}
			try
			{
				// Both helpers return a fully read MemoryStream rewound to 0, so no file handle
				// stays open; on failure they report it and return null.
				if (encryted)
				{
					rr = new ResourceReader(DecryptFile(input));
				}
				else
				{
					rr = new ResourceReader(GetMemoryStream(input));
				}
				// Each value is stored as its ToString text, so images are not usable from dic.
				System.Collections.IDictionaryEnumerator enumerator = rr.GetEnumerator();
				while (enumerator.MoveNext())
				{
					string key = enumerator.Key.ToString();
					string value = enumerator.Value.ToString();
					dic.Add(key, value);
				}
				// With no "ID" entry, PARTNERID "P1" and APPLICATIONDISPLAYNAME "App" give
				// "P1.App"; only the second gives "unknown.App"; neither leaves "unknown".
				string brandingId = "";
				if (dic.TryGetValue(Logid, out brandingId))
				{
					_brandingId = brandingId;
				}
				else
				{
					if (dic.TryGetValue(company, out brandingId))
					{
						_brandingId = brandingId;
					}
					string brandName = "";
					if (dic.TryGetValue(brand, out brandName))
					{
						_brandingId = _brandingId + "." + brandName;
					}
				}
			}
			catch (Exception ex)
			{
				// dic keeps whatever entries were read before the failure, and the getters still
				// return defaults.
				ProjectData.SetProjectError(ex);
				Common.DealError(string.Format("@ {0}.{1} {2}", Id, "Constructor", ex.Message));
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Decrypts the whole file with the provider's default DES mode and padding into memory; a
		/// wrong key or corrupt data yields null after reporting.
		/// </summary>
		private Stream DecryptFile(string resfile)
		{
			Stream result;
			try
			{
				DESCryptoServiceProvider dESCryptoServiceProvider = new DESCryptoServiceProvider();
				dESCryptoServiceProvider.Key = Encoding.ASCII.GetBytes(sKey);
				dESCryptoServiceProvider.IV = Encoding.ASCII.GetBytes(sKey);
				ICryptoTransform transform;
				FileStream stream;
				transform = dESCryptoServiceProvider.CreateDecryptor();
				stream = new FileStream(resfile, FileMode.Open, FileAccess.Read);
				CryptoStream cryptoStream = new CryptoStream(stream, transform, CryptoStreamMode.Read);
				MemoryStream memoryStream = new MemoryStream();
				cryptoStream.CopyTo(memoryStream);
				// CopyTo leaves the position at the end, and ResourceReader reads from the current
				// position.
				memoryStream.Seek(0L, SeekOrigin.Begin);
				result = memoryStream;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Common.DealError(string.Format("@{0}.{1} {2}", Id, "DecryptFile", ex.Message));
				result = null;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		private Stream GetMemoryStream(string resfile)
		{
			Stream result;
			try
			{
				MemoryStream memoryStream = new MemoryStream(File.ReadAllBytes(resfile));
				memoryStream.Seek(0L, SeekOrigin.Begin);
				result = memoryStream;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Common.DealError(string.Format("@{0}.{1} {2}", Id, "GetMemoryStream", ex.Message));
				result = null;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Tries sName as given, then upper-cased. "#FF0000" goes through ColorConverter; "Color
		/// [A=255, R=10, G=20, B=30]" splits on ',' and ']' into "Color [A=255", " R=10", " G=20",
		/// " B=30", "", and the text after each "=" gives ARGB 255,10,20,30. Empty values, other
		/// forms and any parse error or component outside 0–255 return cDefault.
		/// </summary>
		public Color GetColor(string sName, Color cDefault)
		{
			Color color;
			try
			{
				string value = "";
				color = cDefault;
				if (dic.TryGetValue(sName, out value) || dic.TryGetValue(sName.ToUpper(), out value))
				{
					if (Operators.CompareString(value, "", false) != 0)
					{
						if (value.Contains("#"))
						{
							object converted;
							converted = new ColorConverter().ConvertFromString(value);
							Color hexColor;
							if (converted == null)
							{
								hexColor = default(Color);
							}
							else
							{
								hexColor = (Color)converted;
							}
							color = hexColor;
						}
						else if (value.Contains("["))
						{
							checked
							{
								string[] array = value.Split(new char[2]
								{
									',',
									']'
								});
								int alpha = Convert.ToInt32(array[0].Substring(array[0].IndexOf("=") + 1));
								int red = Convert.ToInt32(array[1].Substring(array[1].IndexOf("=") + 1));
								int green = Convert.ToInt32(array[2].Substring(array[2].IndexOf("=") + 1));
								int blue = Convert.ToInt32(array[3].Substring(array[3].IndexOf("=") + 1));
								color = Color.FromArgb(alpha, red, green, blue);
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				color = cDefault;
				ProjectData.ClearProjectError();
			}
			return color;
		}

		/// <summary>
		/// Spaces are removed and case is kept, so "Main Logo" reads "MainLogo". A missing name, a
		/// closed reader or any stored type other than Bitmap returns iDefault.
		/// </summary>
		public Image GetImage(string sName, Image iDefault)
		{
			Image result;
			try
			{
				sName = sName.Replace(" ", "");
				string s = "";
				byte[] array = null;
				rr.GetResourceData(sName, out s, out array);
				System.Runtime.Serialization.Formatters.Binary.BinaryFormatter binaryFormatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
				binaryFormatter.Binder = new BitmapOnlyBinder();
				MemoryStream serializationStream = new MemoryStream(array);
				Image image = (Bitmap)binaryFormatter.Deserialize(serializationStream);
				if (object.Equals(image, null))
				{
					result = iDefault;
				}
				else
				{
					result = image;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = iDefault;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Tries the upper-cased name first, then the name as given; an empty or non-integer entry
		/// falls through, e.g. "ABC" = "x" and "abc" = "5" give 5 for "abc".
		/// </summary>
		public int GetInteger(string sName, int iDefault)
		{
			int result;
			try
			{
				int parsed;
				string value = "";
				if (dic.TryGetValue(sName.ToUpper(), out value) && Operators.CompareString(value, "", false) != 0 && int.TryParse(value, out parsed))
				{
					result = parsed;
				}
				else if (dic.TryGetValue(sName, out value) && Operators.CompareString(value, "", false) != 0 && int.TryParse(value, out parsed))
				{
					result = parsed;
				}
				else
				{
					result = iDefault;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = iDefault;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Same lookup order as GetInteger, but an existing entry is returned even when empty; only
		/// a missing key gives sDefault.
		/// </summary>
		public string GetText(string sName, string sDefault)
		{
			string result;
			try
			{
				string value = "";
				if (dic.TryGetValue(sName.ToUpper(), out value))
				{
					result = value;
				}
				else if (dic.TryGetValue(sName, out value))
				{
					result = value;
				}
				else
				{
					result = sDefault;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = sDefault;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Does no work and returns "SUCCESS" on every path, as do Initialize and Load.
		/// </summary>
		public dbResult Configure(dbPacket Config)
		{
			dbResult result;
			try
			{
				result = new dbResult("SUCCESS");
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Common.DealError(string.Format("@ {0}.{1} {2}", Id, "Configure", ex.Message));
				result = new dbResult("SUCCESS");
				ProjectData.ClearProjectError();
			}
			return result;
		}

		public Image GetPicture(string sPicture, string sState)
		{
			throw new NotSupportedException();
		}

		public Image GetPicture(string sPicture)
		{
			return null;
		}

		public object GetProperty(string sProperty)
		{
			return null;
		}

		public dbResult Initialize(dbPacket Config)
		{
			dbResult result;
			try
			{
				result = new dbResult("SUCCESS");
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Common.DealError(string.Format("@ {0}.{1} {2}", Id, "Initialize", ex.Message));
				result = new dbResult("SUCCESS");
				ProjectData.ClearProjectError();
			}
			return result;
		}

		public dbResult Load()
		{
			dbResult result;
			try
			{
				result = new dbResult("SUCCESS");
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Common.DealError(string.Format("@ {0}.{1} {2}", Id, "Load", ex.Message));
				result = new dbResult("SUCCESS");
				ProjectData.ClearProjectError();
			}
			return result;
		}

		public void SetProperty(string sProperty, object sValue)
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Only images stop working after this, since dic stays filled. Returns "SUCCESS" even when
		/// rr is null or Close fails.
		/// </summary>
		public dbResult Unload()
		{
			if (!object.Equals(rr, null))
			{
				try
				{
					rr.Close();
					return new dbResult("SUCCESS");
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					Common.DealError(string.Format("@ {0}.{1} {2}", Id, "Unload", ex.Message));
					ProjectData.ClearProjectError();
				}
			}
			return new dbResult("SUCCESS");
		}

		/// <summary>
		/// Closes rr only when disposing is true; errors are reported, not thrown.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				try
				{
					if (!object.Equals(rr, null))
					{
						rr.Close();
					}
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					Common.DealError(string.Format("@ {0}.{1} {2}", Id, "Dispose", ex));
					ProjectData.ClearProjectError();
				}
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Resolves only the full name of System.Drawing.Bitmap, whatever the assembly name, and
		/// throws for any other type, which GetImage turns into iDefault.
		/// </summary>
		private sealed class BitmapOnlyBinder : SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				if (typeName == typeof(Bitmap).FullName)
				{
					return typeof(Bitmap);
				}
				throw new SerializationException("Type not allowed: " + typeName);
			}
		}
	}
}
