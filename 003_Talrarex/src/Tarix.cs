/*
 * Converts today's Gregorian date to a Solar Hijri date and adds or subtracts days on Solar Hijri
 * strings of the form yyyy/mm/dd. Tabdil_shamsi leaves its day, month and year in the per-thread
 * fields, and the Mah, Rooz and Sal getters read those fields right after calling it. The add and
 * subtract methods also overwrite the fields while parsing. Jahat sets the output order for later
 * conversions: dd/mm/yyyy for "ltr", yyyy/mm/dd otherwise.
 */
namespace Talrarex
{
	using System;
	using System.Web;
	using System.Globalization;
			
	/// <summary>
	/// Helpers for Solar Hijri dates. Results pass through static fields that each thread holds
	/// for itself, so concurrent calls don't overwrite each other's day, month and year.
	/// </summary>
	public class Tarix
	{
		[ThreadStatic] private static int iDay=0;
		[ThreadStatic] private static int iMonth=0;
		[ThreadStatic] private static int iYear=0;
		private static string sDirection="ltr";

		[ThreadStatic] static string sHijriDate="";
		public Tarix()
		{
			// Called for its side effect, which fills the per-thread fields with today's date.
			sHijriDate=Tabdil_shamsi(DateTime.Now);
		}


		/// <summary>
		/// Treats every month as 30 days: the date becomes a day of the year, iDays is added, and
		/// the total is split back into month and day. For 1400/02/15 plus 10, NewDays is
		/// 15+30+10=55, so month (55+29)/30=2 and day 55%30=25.
		/// </summary>
		public static string Ezafe_rooz30(string strDate,int iDays)
		{
			string strReturn="";
			iDay=int.Parse(strDate.Substring(8,2));
			iMonth=int.Parse(strDate.Substring(5,2));
			iYear=int.Parse(strDate.Substring(0,4));
			int MaxDay=30;
			int NewDays;
			if (iMonth<=6)
				NewDays=(iDay+(iMonth-1)*MaxDay)+iDays;
			else
				NewDays=iDay+(iMonth-7)*MaxDay+186+iDays;
			if (NewDays<186)
				strReturn=string.Format("{0:d4}/{1:d2}/{2:d2}",iYear+(NewDays+30)/30/12,(NewDays + 29)/30,((NewDays % 30) == 0 ? MaxDay : NewDays % 30));	
			else if (NewDays==186)
				strReturn=string.Format("{0:d4}/{1:d2}/{2:d2}",iYear+NewDays/30/12,(NewDays + 29)/30,(NewDays % 30) == 0 ? 31 : NewDays % 30);	
			else if (NewDays>186)
				strReturn=string.Format("{0:d4}/{1:d2}/{2:d2}",((NewDays % (MaxDay * 12 + 6))==0 ? iYear+((NewDays-(MaxDay * 12 + 6)) / (MaxDay * 12 + 6)) : iYear+NewDays / (MaxDay * 12 + 6) ),((((NewDays-186)%30) == 0 ? (NewDays-186)/30 + 6 :(NewDays-186)/30 + 7) % 12 == 0 ?  12 :((NewDays-186)%30) == 0 ? (((NewDays-186)/30 + 6) % 12):(((NewDays-186)/30 + 7) % 12)),(((NewDays-186) % MaxDay) == 0) ? 30 : (NewDays-186) % MaxDay);	

			return 	strReturn;	
		}
		/// <summary>
		/// Uses 31-day months up to day 186 and 30-day months after it; 1400/03/20 plus 15 gives
		/// NewDays 97, month (97+30)/31=4 and day 97%31=4.
		/// </summary>
		public static string Ezafe_rooz(string strDate,int iDays)
		{
			string strReturn="";
			iDay=int.Parse(strDate.Substring(8,2));
			iMonth=int.Parse(strDate.Substring(5,2));
			iYear=int.Parse(strDate.Substring(0,4));
			int MaxDay=31;
			int NewDays;
			if (iMonth<=6)	
				NewDays=(iDay+(iMonth-1)*MaxDay)+iDays;
			else
				NewDays=iDay+(iMonth-7)*30+186+iDays;
							
			// Past day 186 the count less 186 fills 30-day months from month 7, so 1400/07/10 plus
			// 5 gives 201-186=15, month 15/30+7=7 and day 15.
			if (NewDays<186)
				strReturn=string.Format("{0:d4}/{1:d2}/{2:d2}",iYear+(NewDays+31)/31/12,(NewDays + 30)/31,(NewDays % 31 == 0) ? MaxDay : NewDays % 31);	
			else if (NewDays==186)
				strReturn=string.Format("{0:d4}/{1:d2}/{2:d2}",iYear+NewDays/MaxDay/12,NewDays/MaxDay,(NewDays % MaxDay == 0) ? MaxDay : NewDays % MaxDay);	
			else if (NewDays>186)
				strReturn=string.Format("{0:d4}/{1:d2}/{2:d2}",((NewDays % 366)==0 ? iYear+((NewDays-366) / 366) : iYear+NewDays / 366 ),((((NewDays-186)%30) == 0 ? (NewDays-186)/30 + 6 :(NewDays-186)/30 + 7) % 12 == 0 ?  12 :((NewDays-186)%30) == 0 ? (((NewDays-186)/30 + 6) % 12):(((NewDays-186)/30 + 7) % 12)),(((NewDays-186) % 30) == 0) ? MaxDay -1: (NewDays-186) % 30);	

			return 	strReturn;	}
		/// <summary>
		/// For 1400/01/05 minus 10, NewDays is -5, the loop turns it into 361 in 1399, and
		/// 361-186=175 gives month 175/30+7=12 and day 25.
		/// </summary>
		public static string Menha_rooz(string strDate,int iDays)
		{
			string strReturn="";
			
			iDay=int.Parse(strDate.Substring(8,2));
			iMonth=int.Parse(strDate.Substring(5,2));
			iYear=int.Parse(strDate.Substring(0,4));
			int MaxDay=31;
			int NewDays;
			if (iMonth<=6)		
				NewDays=(iDay+(iMonth-1)*MaxDay)-iDays;
			else
				NewDays=iDay+(iMonth-7)*30+186-iDays;
			// A day before the first of the year falls in the previous year, counted as 366 days.
			while (NewDays<=0)
			{
				NewDays+=366;
				iYear--;
			}
							
			if (NewDays<186)
				strReturn=string.Format("{0:d4}/{1:d2}/{2:d2}",iYear+(NewDays+31)/31/12,(NewDays + 30)/31,(NewDays % 31 == 0) ? MaxDay : NewDays % 31);	
			else if (NewDays==186)
				strReturn=string.Format("{0:d4}/{1:d2}/{2:d2}",iYear+NewDays/MaxDay/12,NewDays/MaxDay,(NewDays % MaxDay == 0) ? MaxDay : NewDays % MaxDay);	
			else if (NewDays>186)
				strReturn=string.Format("{0:d4}/{1:d2}/{2:d2}",((NewDays % 366)==0 ? iYear+((NewDays-366) / 366) : iYear+NewDays / 366 ),((((NewDays-186)%30) == 0 ? (NewDays-186)/30 + 6 :(NewDays-186)/30 + 7) % 12 == 0 ?  12 :((NewDays-186)%30) == 0 ? (((NewDays-186)/30 + 6) % 12):(((NewDays-186)/30 + 7) % 12)),(((NewDays-186) % 30) == 0) ? 30 : (NewDays-186) % 30);	
			return strReturn;	
		}
		/// <summary>
		/// Gregorian day 80 starts the Solar Hijri year, so days up to 79 get 365 added before the
		/// shift by 79. For day 100 of 2023, the year is 1402 and the shifted day is 21, which
		/// falls in month 1.
		/// </summary>
		private static string Tabdil_shamsi(DateTime dt)
		{	
			
			int iGregorianYear=dt.Year;
			
			int iDayOfYear=dt.DayOfYear;
			iYear=(iDayOfYear <=79) ? iGregorianYear - 622 : iGregorianYear - 621;
			if (iGregorianYear % 4 == 1)
				iDayOfYear = iDayOfYear + 1;
			if (dt.DayOfYear <=79)
				iDayOfYear = iDayOfYear + 365;
			iDayOfYear=iDayOfYear - 79;
			if (iDayOfYear <= 186)
			{
				// A remainder of 0 means the last day of the previous month, so 62 gives month 2,
				// day 31.
				iMonth=iDayOfYear / 31;
				iDay=iDayOfYear - (iMonth * 31);
				if (iDay==0)
					iDay=31;
				else
					iMonth=iMonth + 1;

			}
			else
			{
				iDayOfYear = iDayOfYear - 186;
				iMonth=iDayOfYear / 30;
				iDay=iDayOfYear - (iMonth * 30);
				iMonth = iMonth+7;
				if (iDay==0)
				{
					iDay=30;
					iMonth = iMonth-1;
				}
			}
			
			if (sDirection=="ltr")
				return string.Format("{0:d2}/{1:d2}/{2:d4}",iDay,iMonth,iYear);
			else
				return string.Format("{0:d4}/{1:d2}/{2:d2}",iYear,iMonth,iDay);
			
		}
		public static string Jahat
		{
			set { sDirection=value ;}
		}
		/// <summary>
		/// Each getter reconverts today's date so the field it returns is current.
		/// </summary>
		public static int Mah
		{
			get 
			{ 
				sHijriDate=Tabdil_shamsi(DateTime.Now) ;
				return iMonth;
			}
		}
		public static int Rooz
		{
			get { 
				sHijriDate=Tabdil_shamsi(DateTime.Now) ;
				return iDay;
			}
		}
		public static int Sal
		{
			get {
				sHijriDate=Tabdil_shamsi(DateTime.Now) ;
				return iYear;
			}
		}
		public static string Shamsi		
		{
			get 
			{ 
				sHijriDate=Satina.Datereverse(Tabdil_shamsi(DateTime.Now));				
				return sHijriDate;
			}
		}
		public static string Shamsi_reverse		
		{
			get 
			{ 
				sHijriDate=Tabdil_shamsi(DateTime.Now);				

				return sHijriDate;
			}
		}	
		/// <summary>
		/// Works by fixed positions, so the input must be dd/mm/yyyy with two-digit day and month.
		/// </summary>
		public static object ReverseTarikh(string tarikh)
		{
			return tarikh.Substring(6,4)+"/"+tarikh.Substring(3,2)+"/"+tarikh.Substring(0,2);
		}
		/// <summary>
		/// Returns whole days from now to that date at 01:01:01, truncated toward zero and negative
		/// once the date has passed.
		/// </summary>
		public static Int32 GetDateDiffer(string tarikhSarresid)
		{
		PersianCalendar PersianCal=new PersianCalendar();
			DateTime DueDate=PersianCal.ToDateTime(Convert.ToInt32(tarikhSarresid.Split('/')[0]), Convert.ToInt32(tarikhSarresid.Split('/')[1]), Convert.ToInt32(tarikhSarresid.Split('/')[2]), 1, 1, 1, 1, 1);
		TimeSpan ts=DueDate-DateTime.Now;
		return ts.Days;
		}
			}	
}
