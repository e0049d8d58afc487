/*
 * Attribute placed on a field or property to name its ini key, give a default text and set the
 * read buffer size used by IniPattern. The default is "" and the size is 260 unless the longer
 * constructors supply them.
 */
using System;

namespace Framework.Configuration{
	/// <summary>
	/// Key配置特性
	/// </summary>
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
	public class KeyAttribute : Attribute
	{
        private readonly string defaultValue;
        private readonly string key;
        private readonly int size;

	    /// <summary>
		/// Key配置特性的构造方法
		/// </summary>
		public KeyAttribute(string key)
		{
			this.defaultValue = "";
			this.key = key;
			size = 260;
		}

		/// <summary>
		/// Key配置特性的构造方法
		/// </summary>
		public KeyAttribute(string key,object defaultVaule)
		{
			// The default is stored as its ToString text, e.g. 80 becomes "80"; a null default
			// throws here.
			this.defaultValue = defaultVaule.ToString();
			this.key = key;
			size = 260;
		}
		/// <summary>
		/// Key配置特性的构造方法
		/// </summary>
		public KeyAttribute(string key,object defaultVaule,int size)
		{
			this.defaultValue = defaultVaule.ToString();
			this.key = key;
			this.size = size;
		}

		/// <summary>
		/// Key
		/// </summary>
		public string Key
		{
			get { return key; }
		}
		/// <summary>
		/// 默认值
		/// </summary>
		public string Default
		{
			get { return defaultValue; }
		}

		/// <summary>
		/// 获取的最大长度
		/// </summary>
		public int Size
		{
			get { return size; }
		}
	}
}
