namespace Talrarex
{
	using System;
	using System.Configuration;

	/// <summary>
	/// The connection string and the string reversals that the other classes share.
	/// </summary>
	public class Satina
	{
		/// <summary>
		/// The host application's connection string named Ertebat (web.config or App.config).
		/// </summary>
		public static string Ertebat
		{
			get { return ConfigurationManager.ConnectionStrings["Ertebat"].ConnectionString; }
		}
		/// <summary>
		/// The string's characters in reverse order.
		/// </summary>
		public static string Strreverse(string str)
		{
			char[] chReverse=str.ToCharArray();
			Array.Reverse(chReverse);
			return new string(chReverse);
		}
		/// <summary>
		/// The '/'-separated parts in reverse order: dd/MM/yyyy becomes yyyy/MM/dd and back.
		/// </summary>
		public static string Datereverse(string strDate)
		{
			string[] strParts=strDate.Split('/');
			Array.Reverse(strParts);
			return string.Join("/",strParts);
		}
	}
}
