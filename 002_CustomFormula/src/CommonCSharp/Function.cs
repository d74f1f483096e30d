/*
 * Static helpers that check the characters of a string, splice or count characters, and turn any
 * object into a number, boolean or trimmed string. Every converter and arithmetic helper works on
 * o.ToString(), so a null argument throws inside its try block and is treated like unparsable
 * text. The arithmetic helpers return 0 on any failure. The To* converters rethrow when throwExp
 * is true, and otherwise fall back to 0, false, "" or the caller's default.
 */
using System;
using System.Windows.Forms;

namespace CommonCSharp
{
	/// <summary>
	/// Function 的摘要说明。
	/// </summary>
	public class Function
	{
		public Function()
		{
		}


		/// <summary>
		/// Accepts only ASCII letters a–z and A–Z. Null or empty gives false, and so does any other
		/// character, including accented or CJK letters.
		/// </summary>
		public static bool IsLetter(string str)
		{
			if(str==null)
				return false;
			else if(""==str)
				return false;
			
			char[] c=str.ToCharArray();
			for(int i=0;i<c.Length;i++)
			{
				if(c[i]<'a' || c[i]>'z'  )
				{
					if(c[i]<'A' || c[i]>'Z')
						return false;

				}
			}
			return true;
		}
		/// <summary>
		/// Unlike IsLetter, this uses Char.IsDigit, so any Unicode decimal digit passes, not just
		/// '0'–'9'. Null or empty gives false.
		/// </summary>
		public static bool IsDigit(string str)
		{
			if(str==null)
				return false;
			else if(""==str)
				return false;
			char[] c=str.ToCharArray();
			for(int i=0;i<c.Length;i++)
			{
				if(!Char.IsDigit(c[i]))
				{
					return false;

				}
			}
			return true;
		}
		/// <summary>
		/// A character passes if it is an ASCII letter or a Char.IsDigit digit; e.g. "ab12" gives
		/// true, and "a_1" stops with false at '_'.
		/// </summary>
		public static bool IsletterOrDigit(string str)
		{
			if(str==null)
				return false;
			else if(""==str)
				return false;
			char[] c=str.ToCharArray();
			for(int i=0;i<c.Length;i++)
			{
				if(c[i]<'a' || c[i]>'z'  )
				{
					if(c[i]<'A' || c[i]>'Z')
					{
						if(!Char.IsDigit(c[i]))
							return false;
					}

				}
			}
			return true;
		}
		

		
		/// <summary>
		/// Returns str with the length characters starting at idx swapped for replaceStr; e.g.
		/// ("a+bc", "X", 2, 2) gives "a+X". idx and length must lie inside str, or Substring throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		public static string ReplaceStringRange(string str,string replaceStr,int idx,int length)
		{
			string repl=str.Substring(idx,length);
			string str1=str.Substring(0,idx );
			string str2=str.Substring(idx +length);

			return str1 + replaceStr + str2;
		} 
		public static int CountChar(string str,char c)
		{
			int idx=0;
			for(int i=0;i<str.Length;i++)
			{
				if(str[i]==c)
					idx=idx+1;
			}
			return idx;
		
		} 
		/// <summary>
		/// Both operands are parsed from their ToString text, and a failed parse or null operand
		/// gives 0, which looks the same as a real zero product.
		/// </summary>
		public static double Multi(object o1,object o2)
		{
			try
			{
				double d1 = double.Parse(o1.ToString());
				double d2 = double.Parse(o2.ToString());
				return d1 * d2;
			}
			catch {
				return 0;
			}
		}
		/// <summary>
		/// Double division by zero does not throw: 1/0 gives Infinity and 0/0 gives NaN. Only parse
		/// failures or null operands reach the catch and return 0.
		/// </summary>
		public static double Div(object o1, object o2)
		{
			try
			{
				double d1 = double.Parse(o1.ToString());
				double d2 = double.Parse(o2.ToString());
				return d1 / d2;
			}
			catch
			{
				return 0;
			}
		}
		public static double Sub(object o1, object o2)
		{
			try
			{
				double d1 = double.Parse(o1.ToString());
				double d2 = double.Parse(o2.ToString());
				return d1-d2;
			}
			catch
			{
				return 0;
			}
		}
		public static double Add(object o1, object o2)
		{
			try
			{
				double d1 = double.Parse(o1.ToString());
				double d2 = double.Parse(o2.ToString());
				return d1 + d2;
			}
			catch
			{
				return 0;
			}
		}

        /// <summary>
        /// With throwExp false, a failed parse returns 0; with true, the caught exception goes back
        /// to the caller.
        /// </summary>
        public static double ToDouble(object o, bool throwExp)
        {
            try
            {
                return double.Parse(o.ToString());
            }
            catch (Exception exp)
            {
                if (throwExp)
                    throw exp;
                return 0;
            }
        }

        public static int ToInt(object o, bool throwExp)
        {
            try
            {
                return int.Parse(o.ToString());
            }
            catch (Exception exp)
            {
                if (throwExp)
                    throw exp;
                return 0;
            }
        }

        /// <summary>
        /// 转换成Bool型的数值，如果转换失败，则该Exception是否能 throw
        /// </summary>
        /// <param name="o"></param>
        /// <param name="throwExp">抛出Exception</param>
        /// <returns></returns>
        public static bool ToBool(object o, bool throwExp)
        {
            try
            {
                return bool.Parse(o.ToString());
            }
            catch (Exception exp)
            {
                if (throwExp)
                    throw exp;
                return false;
            }
        }

        /// <summary>
        /// Trims surrounding whitespace; a null o returns "" unless throwExp is true.
        /// </summary>
        public static string ToString(object o, bool throwExp)
        {
            try
            {
                return o.ToString().Trim();
            }
            catch (Exception exp)
            {
                if (throwExp)
                    throw exp;
                return "";
            }

        }



        public static double ToDouble(object o, double defaultValue, bool throwExp)
        {
            try
            {
                return double.Parse(o.ToString());
            }
            catch (Exception exp)
            {
                if (throwExp)
                    throw exp;
                else
                    return defaultValue;
            }
        }

        public static int ToInt(object o, int defaultValue, bool throwExp)
        {
            try
            {
                return int.Parse(o.ToString());
            }
            catch (Exception exp)
            {
                if (throwExp)
                    throw exp;
                else
                    return defaultValue ;
            }
        }

        /// <summary>
        /// 转换失败（含 null）时返回 defaultValue，不抛出异常
        /// </summary>
        public static double ToDouble(object o, double defaultValue)
        {
            return ToDouble(o, defaultValue, false);
        }

        public static int ToInt(object o, int defaultValue)
        {
            return ToInt(o, defaultValue, false);
        }

        /// <summary>
        /// 转换成Bool型的数值，如果转换失败，则该Exception是否能 throw
        /// </summary>
        /// <param name="o"></param>
        /// <param name="throwExp">抛出Exception</param>
        /// <returns></returns>
        public static bool ToBool(object o, bool defaultValue, bool throwExp)
        {
            try
            {
                return bool.Parse(o.ToString());
            }
            catch (Exception exp)
            {
                if (throwExp)
                    throw exp;
                else
                    return defaultValue;
            }
        }

		/// <summary>
		/// //把 o 转换成Double 后 进行保留小数点后的位数
		/// </summary>
		/// <param name="o"></param>
		/// <param name="dec"></param>
		/// <returns></returns>
		public static object FormatToDouble(object o, int dec)
		{
			// NaN marks failure, so text that parses to NaN also comes back as the original
			// object.
			double  _thevalue = ToDouble(o, double.NaN, false);

			//如果不能转换为双精度，则返回 
			if (double.IsNaN(_thevalue))
				return o;

			//小数点后进行转换
			_thevalue = Math.Round(_thevalue, dec);

			// Math.Round rounds halves to even, e.g. 0.125 with dec 2 gives 0.12. A dec outside
			// 0–15 throws ArgumentOutOfRangeException, and nothing here catches it.
			return _thevalue;
		}
	}
}
