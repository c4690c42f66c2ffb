using System;
using System.Drawing;
using System.Text;
using System.Text.RegularExpressions;

using Microsoft.WindowsMobile.PocketOutlook;

/// <summary>
/// String helpers used throughout the application.
/// </summary>
public class StringUtility
{
	// Track the shortest display width as we search for a valid truncated string.
	public static string ShortString(Graphics g, string text, Font font, int desWidth)
	{
		// Returns the text unchanged when it fits. Otherwise it builds a prefix one character at a
		// time, starting from the first character, and appends "...".
		SizeF sizeF = g.MeasureString(text, font);
		SizeF dotsSizeF = g.MeasureString("...", font);
		string disString = text;
		// width too long, we need to truncate it
		if (sizeF.Width > desWidth)
		{
			// The budget leaves room for the ellipsis, and takes 3 more pixels when over 6 remain.
			// For example, desWidth 100 with dots 12 gives 88, then 85.
			int textMaxWidth = desWidth - (int)dotsSizeF.Width;
			if (textMaxWidth > 6)
			{
				textMaxWidth -= 3;
			}
			char[] chars = text.ToCharArray();
			disString = "";
			disString += chars[0].ToString();
			// The width is measured before each append, so the kept prefix can end one character
			// past the budget.
			for (int i = 1; i < chars.Length; i++)
			{
				if (g.MeasureString(disString, font).Width >= textMaxWidth)
				{
					break;
				}
				else
				{
					disString += chars[i].ToString();
				}
			}
			disString += "...";
		}
		return disString;
	}

	/// <summary>
	/// Estimates word-wrapped size. Words are split on single spaces and lines are counted, then
	/// the result is desWidth by line count times the single-line height of the whole text.
	/// </summary>
	public static SizeF MeasureStringExtend(Graphics g, string text, Font font, int desWidth)
	{
		int moveColumn = 0;
		int lineNumber = 0;
		int lineShift = 0;
		StringBuilder builder = new StringBuilder();
		SizeF sizeF = g.MeasureString(text, font);
		// width too long, we need to truncate it
		if (sizeF.Width > desWidth)
		{
			string[] words = text.Split(' ');
			for (int index = 0; index < words.Length; index++)
			{
				builder.Append(words[index] + " ");
				lineShift = (int)g.MeasureString(builder.ToString(), font).Width;
				// A word that overflows the current line raises the count and starts the next
				// line.
				if (lineShift > desWidth)
				{
					moveColumn = builder.ToString().LastIndexOf(@" ");
					if (moveColumn > 0)
					{
						builder.Remove(0, builder.Length);
						builder.Append(words[index] + " ");
						lineNumber++;
					}
					else
					{
						builder.Remove(0, builder.Length);
						lineNumber++;
					}
				}//else if close.
			}
			//if there are more words in the build we have to had one line more
			if (builder.Length > 0)
			{
				lineNumber++;
			}
		}
		else
		{
			lineNumber++;
		}
		return new SizeF(desWidth, lineNumber * sizeF.Height);
	}

	public static string StripEmail(string emailStr)
	{
		string strEmail = emailStr;
		if ((strEmail.IndexOf('<') != -1) && (strEmail.IndexOf('>') != -1))
		{
			string email = string.Empty;
			string pattern = "<(.*?)>";
			Regex r = new Regex(pattern, RegexOptions.IgnoreCase);
			Match m = r.Match(strEmail);
			while (m.Success)
			{
				if (m.Groups[0].Value.Length > 0)
				{
					email = m.Groups[1].Value;
				}
				m = r.Match(strEmail, m.Index + m.Length);
			}
			if (!string.IsNullOrEmpty(email))
			{
				strEmail = email;
			}
		}
		return strEmail;
	}

	/// <summary>
	/// Inputs of 8 or fewer or more than 15 characters, and email addresses, are returned as given.
	/// Others are reduced to digits by removing separators at fixed positions. For example,
	/// "1-555-123-4567" and "(555) 123-4567" both become 5551234567.
	/// </summary>
	public static string formatPhone(string x)
	{
		double d = 0.0;
		if (x.Length <= 8 || x.Length > 15 || x.IndexOf('@') != -1)
			return x;

		if (x.StartsWith("1-"))
		{
			x = x.Remove(0, 1);
			x = x.Remove(0, 1);
			x = x.Remove(3, 1);
			x = x.Remove(6, 1);
		}
		if (x.Length == 14)
		{
			x = x.Remove(0, 1);
			x = x.Remove(3, 1);
			x = x.Remove(3, 1);
			x = x.Remove(6, 1);
			d = double.Parse(x);
		}
		else if (x.Length == 12)
		{
			x = x.Remove(3, 1);
			x = x.Remove(6, 1);
			d = double.Parse(x);
		}
		else if (x.Length == 10)
		{
			d = double.Parse(x);
		}
		else
		{
			d = double.Parse(x);
		}

		// Formats 5551234567 as "(555) 123-4567".
		x = string.Format("{0:(###) ###-####}", d);
		return x;
	}

	/// <summary>
	/// Looks the sender up in the device contacts by mobile number, raw or formatted, or by any of
	/// three email fields. Returns "Last, First" of the first match, or else the stripped address.
	/// Any exception, including one from formatPhone, also falls back to the stripped address.
	/// </summary>
	public static string GetContactName(string emailStr)
	{
		string strEmail = StripEmail(emailStr);
		try
		{
			Contact pocItem = null;
			OutlookSession session = new OutlookSession();
			ContactCollection rootContacts = session.Contacts.Items;

			// Double quotes are removed because the value is placed inside quoted terms of the
			// restriction string.
			string safeEmail = strEmail.Replace("\"", string.Empty);
			ContactCollection restrictedCollection = rootContacts.Restrict("[MobileTelephoneNumber] = \"" + StringUtility.formatPhone(safeEmail) + "\" OR [MobileTelephoneNumber] = \"" + safeEmail + "\" OR [Email1Address] = \"" + safeEmail + "\" OR [Email2Address] = \"" + safeEmail + "\" OR [Email3Address] = \"" + safeEmail + "\"");
			if (restrictedCollection != null && restrictedCollection.Count > 0)
			{
				pocItem = restrictedCollection[0];
				string strLastName = pocItem.LastName;
				string strFirstName = pocItem.FirstName;

				// The ", " is added only with a last name, so a first name alone shows without a
				// comma.
				if (!string.IsNullOrEmpty(strLastName))
				{
					strLastName = strLastName + ", ";
				}
				else
				{
					strLastName = string.Empty;
				}
				if (string.IsNullOrEmpty(strFirstName))
				{
					strFirstName = string.Empty;
				}

				string Name = strLastName + strFirstName;
				if (!string.IsNullOrEmpty(Name))
				{
					strEmail = Name;
				}
			}
		}
		catch
		{
		}
		return strEmail;
	}
} //Class
