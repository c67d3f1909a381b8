/*
 * Reformats strings: Hazf_Ezafe collapses runs of spaces and trims, Mamouly strips commas, and
 * Rialy cuts off the decimal part and inserts thousands separators.
 */
namespace Talrarex
{
	using System;
	using System.Web;

	public class adad
	{
		[ThreadStatic] private static char[] chNumber=new char[50];
		public static string Hazf_Ezafe(string str)			
		{
			string RetVal="";

			
			char[] strChars=str.ToCharArray();
			int Fasele=0;
			for (int i=0;i<strChars.Length ;i++)  
			{
				if (Fasele>0 && strChars[i]!=' ')
				{
					Fasele=0;
					RetVal+=" ";
				}
				if (strChars[i]!=' ')
					RetVal+=strChars[i];
				else
					Fasele+=1;

			}
			return RetVal.Trim();

		}
		public static string Mamouly(string strNumber)
		{
			chNumber=strNumber.ToCharArray();
			for (int i=0;i<strNumber.Length ;i++)  
			{
				if (chNumber[i]==',')
				{
					// i-- makes the loop recheck the same index after the removal.
					strNumber=strNumber.Remove(i--,1);
					chNumber=strNumber.ToCharArray();
				}
			}
			
			return strNumber;
		}
		public static string Rialy(string strNumber)
		{
			chNumber=strNumber.ToCharArray();
			for (int i=0;i<strNumber.Length ;i++)  
			{
                if (chNumber[i] =='.')
                {
                    strNumber=strNumber.Remove(i, strNumber.Length - i);
                    break;
                }
            }
            // Starting at Length%3 places the first comma after the leading group, and i++ skips
            // the inserted comma; 1234567 gets commas at 1 and 5, giving 1,234,567.
            for (int i = strNumber.Length % 3; i < strNumber.Length; i = i + 3)
			{
				if (i!=0)
					strNumber=strNumber.Insert(i++,",");
			}
			return strNumber;
		} 
	
	}	
}
