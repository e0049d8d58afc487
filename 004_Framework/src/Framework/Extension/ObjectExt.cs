/*
 * Static extension methods that pick between values, create objects by reflection, add a property
 * to a SerializationInfo, deep-clone through binary serialization, convert colors to and from hex
 * strings, fill bitmaps with a color, release COM objects and format key combinations.
 * IfDefaultThen builds its condition and hands it to IfThen, and the Size overload of CreateImage
 * does the work for the width/height one. Both color parsers return Color.Empty instead of
 * throwing on empty or unparsable input. The methods keep no shared state.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using Framework.FastReflection;
using Framework.Utility;


namespace Framework.Extension
{
  public static class ObjectExt
  {
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static T IfDefaultThen<T>(this T obj, T valueIfDefault)
    {
	    // The default is null for reference types and zero for numbers, so 0.IfDefaultThen(5)
	    // returns 5 and 3.IfDefaultThen(5) returns 3.
	    return IfThen<T>(obj, object.Equals((object) obj, (object) default(T)), valueIfDefault);
    }

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static T IfDefaultThen<T>(this T obj, T valueIfDefault, T valueIfNotDefault)
    {
	    return IfThen<T>(obj, object.Equals((object) obj, (object) default(T)), valueIfDefault, valueIfNotDefault);
    }

    /// <summary> Returns valueIfTrue if isTrue is true, otherwise obj. </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static T IfThen<T>(this T obj, bool isTrue, T valueIfTrue)
    {
      return !isTrue ? obj : valueIfTrue;
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static T IfThen<T>(this T obj, bool isTrue, T valueIfTrue, T valueIfFalse)
    {
      // The receiver is ignored here; it only allows the call to be written in extension form.
      return !isTrue ? valueIfFalse : valueIfTrue;
    }

		/// <summary>
		/// Returns null rather than throwing: for a null type, when no constructor exists, or when
		/// the constructor lookup is ambiguous. An error of the constructor itself reaches the caller.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static object CreateInstance(this Type type, params object[] parameters)
    {
      object result;

      if (type == null)
      {
        return null;
      }

      try
      {
        // A null argument array is treated as empty, so the lookup below searches for a
        // parameterless constructor.
        parameters = parameters ?? new object[] {};

        // Public and non-public constructors are both searched, and a null argument is described
        // to the binder as type object.
        var constructor = type.GetConstructor(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, Type.DefaultBinder,
					parameters.Select(o => o != null ? o.GetType() : typeof(object)).ToArray(), null);

        if (constructor != null)
        {
          result = constructor.FastInvoke(parameters);
        }
        else
        {
          // 匹配参数最少的构造函数

          var minParametersConstructor = type.GetConstructors(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic)
						.OrderBy(c => c.GetParameters().Length).FirstOrDefault();

          if (minParametersConstructor != null)
          {
            // When no signature matches, the caller's arguments are discarded and the constructor
            // with the fewest parameters gets one null per parameter; a constructor (string, int)
            // receives two nulls.
            result = minParametersConstructor.FastInvoke(new object[minParametersConstructor.GetParameters().Length]);
          }
          else
          {
            // A type that declares no instance constructor produces null.
            result = null;
          }
        }
      }
      catch (AmbiguousMatchException)
      {
        result = null;
      }

      return result;
    }

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static void AddValue<T>(this SerializationInfo info, Expression<Func<T>> propertyExpression)
    {
      // The entry's key is the property name taken from the expression, and its value comes from
      // compiling and running the expression; () => Name adds "Name" with its current value.
      info.AddValue(ExpressionExt.ExtractPropertyName(propertyExpression), propertyExpression.Compile().Invoke());
    }

    /// <summary> 深度克隆. </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static T DeepClone<T>(this T @object)
    {
      // The check uses the static type T, not the runtime type, and it runs before the null check,
      // so a null of a non-serializable T still throws.
      if (!typeof(T).IsSerializable)
      {
        throw new ArgumentException(@"The type must be serializable.", @"source");
      }

      if (ReferenceEquals(@object, null))
      {
        return default(T);
      }

      try
      {
        using (Stream objectStream = new MemoryStream())
        {
          var formatter = new BinaryFormatter();

          formatter.Serialize(objectStream, @object);

          // The stream must be rewound to the start, or deserialization would begin reading at its
          // end.
          objectStream.Position = 0;

          return (T)formatter.Deserialize(objectStream);
        }
      }
      catch
      {
				// The failure is logged with the object, then the original exception is rethrown
				// unchanged.
				Log.E("Deep clone failed:", @object);
        throw;
      }
    }

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static string ToArgbString(this Color color, string prefix = "#")
    {
      // Each channel is written as two lowercase hex digits in A, R, G, B order;
      // Color.FromArgb(255, 16, 32, 48) gives "#ff102030".
      return string.Format("{0}{1:x2}{2:x2}{3:x2}{4:x2}", prefix, color.A, color.R, color.G, color.B);
    }

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static Color FromArgbString(this string strColor, string prefix = "#")
    {
      try
      {
        // Whitespace and any leading prefix characters are removed and the prefix is added once
        // before ColorTranslator.FromHtml parses the text; TrimStart treats the prefix as a set of
        // characters, not as a string.
        return !string.IsNullOrEmpty(strColor) ? ColorTranslator.FromHtml(prefix + strColor.Trim().TrimStart(prefix.ToCharArray()).Trim()) : Color.Empty;
      }
      catch
      {
        return Color.Empty;
      }
    }

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static string ToAbgrString(this Color color, string prefix = "&H")
    {
      // Same layout as ToArgbString, but red and blue trade places; Color.FromArgb(255, 16, 32,
      // 48) gives "&Hff302010".
      return string.Format("{0}{1:x2}{2:x2}{3:x2}{4:x2}", prefix, color.A, color.B, color.G, color.R);
    }

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static Color FromAbgrString(this string strColor, string prefix = "&H")
    {
      try
      {
        if (!string.IsNullOrEmpty(strColor))
        {
          var rgbColor = ColorTranslator.FromHtml(prefix + strColor.Trim().TrimStart(prefix.ToCharArray()).Trim());

          // The text is parsed as if it were ARGB, so swapping the R and B channels here restores
          // the ABGR order that ToAbgrString wrote.
          return Color.FromArgb(rgbColor.A, rgbColor.B, rgbColor.G, rgbColor.R);
        }

        return Color.Empty;
      }
      catch
      {
        return Color.Empty;
      }
    }

    /// <summary> 创建指定大小的图像并填充颜色. </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static Image CreateImage(this Color color, int width = 16, int height = 16)
    {
      return CreateImage(color, new Size(width, height));
    }

    /// <summary> 创建指定大小的图像并填充颜色. </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static Image CreateImage(this Color color, Size size)
    {
      // The Graphics is disposed in the finally block, while the bitmap passes to the caller, who
      // must dispose it.
      var img = new Bitmap(size.Width, size.Height);
      var graphics = Graphics.FromImage(img);

      try
      {
        graphics.Clear(color);
      }
      finally
      {
        graphics?.Dispose();
      }

      return img;
    }

    /// <summary> 释放COM对象. </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static void ReleaseComObject(this object comObj)
    {
      if (comObj == null)
      {
        return;
      }

      // For an enumerable, each non-null COM element is released, and the enumerable itself is
      // never passed to ReleaseComObject.
      if (comObj is IEnumerable<object>)
      {
        ((IEnumerable<object>)comObj).Where(obj => obj != null && Marshal.IsComObject(obj)).ForEach(obj => Marshal.ReleaseComObject(obj));
      }
      else if (Marshal.IsComObject(comObj))
      {
        Marshal.ReleaseComObject(comObj);
      }
    }

    /// <summary> 转换为可读的字符串. </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static string ToFriendlyString(this Keys key)
    {
      // Masking with KeyCode strips the modifier bits, so Keys.Control | Keys.S becomes "Ctrl+S";
      // modifiers always appear in Ctrl, Shift, Alt order.
      var code = key & Keys.KeyCode;
      var ctrl = (key & Keys.Control) == Keys.Control;
      var shift = (key & Keys.Shift) == Keys.Shift;
      var alt = (key & Keys.Alt) == Keys.Alt;

      return string.Concat(ctrl ? "Ctrl+" : string.Empty, shift ? "Shift+" : string.Empty, alt ? "Alt+" : string.Empty, code);
    }
	}
}
