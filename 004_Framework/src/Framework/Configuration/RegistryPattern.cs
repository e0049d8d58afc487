/*
 * Maps a configuration object's public fields and properties to registry values: LoadFromFile
 * reads them into a new instance, and SaveToFile writes them back. Both methods find each member's
 * location the same way. The root key comes from the member's HKeyAttribute, or else the shared
 * hKey field. The subkey and value name come from its SubKeyAttribute, or else an empty subkey and
 * the member's name. hKey changes only when a non-null hive parameter is passed, so a later call
 * with a null parameter reuses the earlier root.
 */
using System;
using System.Linq;
using System.Xml.Serialization;
using Framework;
using System.Reflection;
using System.IO;
using Framework.FastReflection;
using Microsoft.Win32;
using RegistryAccess;

namespace Framework.Configuration
{
	public class RegistryPattern : IConfigurationPattern
	{
		public Pattern Pattern
		{
			get
			{
				return Pattern.Registry;
			}
		}
		
		/// <summary>
		/// Root key for members without an HKeyAttribute; it is set from the hive parameter or by
		/// GetHKeyObject.
		/// </summary>
		RegistryKey hKey;

		/// <summary>
		/// Takes the root key from the first class attribute that is both a
		/// ConfigurationPatternAttribute and an HKeyAttribute; if there is none, hKey keeps its
		/// value.
		/// </summary>
		private void GetHKeyObject()
		{
			if (GetType().GetCustomAttributes(typeof(ConfigurationPatternAttribute), false) is object[] attrs)
			{
				foreach (var attr in attrs)
				{
					if (attr is HKeyAttribute hAttr)
					{
						hKey = hAttr.HKey;
						return;
					}
				}
			}
			else
				hKey = null;
		}

		/// <summary>
		/// Both outputs start null; if a member carries several attributes of one kind, the last
		/// one returned wins.
		/// </summary>
		private void TrySubKeyObject(MemberInfo member, out HKeyAttribute hKeyAttr, out SubKeyAttribute subKeyAttr)
		{
			hKeyAttr = null;
			subKeyAttr = null;
			object[] attrs = member.GetCustomAttributes(false);
			if (attrs == null || attrs.Length == 0)
				return;
			foreach (var attr in attrs)
			{
				if (attr is HKeyAttribute)
					hKeyAttr = (HKeyAttribute)attr;
				else if (attr is SubKeyAttribute)
					subKeyAttr = (SubKeyAttribute)attr;
			}
		}

#region "LoadFromFile SaveToFile"

		public object LoadFromFile(string fileName, object parameter, Type type)
		{
			if ((parameter != null))
				hKey = RegistryHiveResolver.GetRootKey((RegistryHive)parameter);
			// Activator needs a public parameterless constructor, and skipped members keep
			// whatever that constructor set.
			object result = Activator.CreateInstance(type);
			RegistryKey parentKey;
			string hName;
			string sPath;
			object defaultValue;
			object value;
			Type memberType;
			HKeyAttribute hKeyAttr;
			SubKeyAttribute subKeyAttr;
			foreach (MemberInfo member in type.GetMembers(BindingFlags.Instance | BindingFlags.Public))
			{
				if (PatternMember.Ignore(member))
					continue;

				parentKey = hKey;
				hName = "";
				sPath = member.Name;
				defaultValue = "";
				TrySubKeyObject(member, out hKeyAttr, out subKeyAttr);
				if ((hKeyAttr != null))
					parentKey = hKeyAttr.HKey;
				if ((subKeyAttr != null))
				{
					hName = subKeyAttr.Path;
					// An empty path becomes a lone separator, and a missing trailing separator is
					// added, so "Software\App" becomes "Software\App\".
					if (hName == "")
						hName = Path.DirectorySeparatorChar.ToString();
					if (hName[hName.Length - 1] != '\\')
						hName = hName + Path.DirectorySeparatorChar.ToString();
					defaultValue = subKeyAttr.DefaultValue;
					if ((subKeyAttr.Name != null))
						sPath = subKeyAttr.Name;
				}

				if (member.MemberType == MemberTypes.Field)
				{
					// Read-only and const fields cannot be assigned, so they are left out, and
					// properties need a setter.
					if (((FieldInfo)member).IsInitOnly || ((FieldInfo)member).IsLiteral)
						continue;
					memberType = ((FieldInfo)member).FieldType;
				}
				else if (member.MemberType == MemberTypes.Property && ((PropertyInfo)member).CanWrite)
					memberType = ((PropertyInfo)member).PropertyType;
				else
					continue;

				try
				{
					using (RegistryKey hKeyObj = parentKey.OpenSubKey(hName))
					{
						// A missing subkey makes OpenSubKey return null and a missing value makes
						// GetValueKind throw, so either case ends in the catch and the default is
						// used.
						RegistryValueKind regKind = hKeyObj.GetValueKind(sPath);
						// Non-binary data is converted through its string form; binary data is
						// taken only for byte[] members, and other members are skipped.
						if (regKind != RegistryValueKind.Binary)
							value = PatternMember.Convert(hKeyObj.GetValue(sPath, defaultValue).ToString(), memberType);
						else if (memberType == typeof(byte[]))
							value = hKeyObj.GetValue(sPath, defaultValue);
						else
							continue;
					}
				}
				catch
				{
					// The attribute's default, or an empty string without one, is converted
					// instead; byte[] members get null, and a failed conversion leaves the member
					// untouched.
					try
					{
						if (memberType != typeof(byte[]))
							value = PatternMember.Convert(defaultValue.ToString(), memberType);
						else
							value = null;
					}
					catch
					{
						continue;
					}
				}

				if (member.MemberType == MemberTypes.Field)
					((FieldInfo)member).FastSetValue(result, value);
				else
					((PropertyInfo)member).FastSetValue(result, value);
			}

			return result;
		}

		public void SaveToFile(string fileName, object parameter, object obj)
		{
			if ((parameter != null))
				hKey = RegistryHiveResolver.GetRootKey((RegistryHive)parameter);

			RegistryKey parentKey;
			string hName;
			RegistryValueKind regKind;
			string sPath;
			object value;
			Type memberType;
			HKeyAttribute hKeyAttr;
			SubKeyAttribute subKeyAttr;
			foreach (MemberInfo member in obj.GetType().GetMembers(BindingFlags.Instance | BindingFlags.Public))
			{
				if (PatternMember.Ignore(member))
					continue;
				// Members marked read-only for configuration are loaded but never written.
				if (member.GetCustomAttributes(false).Any(o => o is ConfigurationReadOnlyAttribute))
					continue;

				parentKey = hKey;
				hName = "";
				sPath = member.Name;
				regKind = RegistryValueKind.Unknown;
				TrySubKeyObject(member, out hKeyAttr, out subKeyAttr);
				if ((hKeyAttr != null))
					parentKey = hKeyAttr.HKey;
				if ((subKeyAttr != null))
				{
					hName = subKeyAttr.Path;
					if (hName == "")
						hName = Path.DirectorySeparatorChar.ToString();
					if (hName[hName.Length - 1] != '\\')
						hName = hName + Path.DirectorySeparatorChar.ToString();
					if ((subKeyAttr.Name != null))
						sPath = subKeyAttr.Name;
					regKind = subKeyAttr.ValueKind;
				}

				// Any error for this member is swallowed so the remaining members are still saved.
				try
				{
					// An obsolete member's value is deleted instead of written.
					if (member.GetCustomAttributes(false).Any(o => o is ConfigurationObsoleteAttribute))
					{
						using (RegistryKey regVal = parentKey.OpenSubKey(hName, true))
						{
							regVal.DeleteValue(sPath);
						}
						continue;
					}

					if ((member.MemberType == MemberTypes.Field))
					{
						// Unlike loading, read-only fields are saved too.
						value = ((FieldInfo)member).FastGetValue(obj);
						memberType = ((FieldInfo)member).FieldType;
					}
					else if ((member.MemberType == MemberTypes.Property) && ((PropertyInfo)member).CanRead)
					{
						value = ((PropertyInfo)member).FastGetValue(obj);
						memberType = ((PropertyInfo)member).PropertyType;
					}
					else
						continue;

					// A missing subkey is created.
					using (RegistryKey regSubKey = parentKey.CreateSubKey(hName))
					{
						try
						{
							if (regSubKey != null)
							{
								// Only a new value gets the attribute's kind, if it names one. Any
								// other value is written with the kind inferred from the object's type.
								if (regSubKey.GetValue(sPath) == null && regKind != RegistryValueKind.Unknown)
									regSubKey.SetValue(sPath, value, regKind);
								else
									regSubKey.SetValue(sPath, value);
							}
						}
						catch
						{
							// A failed write is retried with the attribute's kind, or with Binary
							// for byte[] members; an error here reaches the outer catch.
							if (regSubKey != null)
							{
								if (memberType != typeof(byte[]))
									regSubKey.SetValue(sPath, value, regKind);
								else
									regSubKey.SetValue(sPath, value, RegistryValueKind.Binary);
							}
						}
					}
				}
				catch
				{
				}
			}
		}
		#endregion
	}
}
