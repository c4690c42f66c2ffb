/*
 * Converts "#RRGGBB" text into an opaque Color. HexToColor trims the text, drops an optional
 * leading '#', and cuts it into three two-character pairs. GetIntFromHex turns each character into
 * 0–15, so each pair becomes 16 × high + low.
 */
using System;
using System.Drawing;

namespace sysaDex.Skinning
{
    public class SkinHelper
    {
        /// <summary>
        /// generate interger stand for hex
        /// </summary>
        private static int GetIntFromHex(string strHex)
        {
            // A to F map to 10–15 in either case. Anything else goes to int.Parse, so the digits
            // 0–9 give their own values and any other character throws a FormatException.
            switch (strHex.ToUpper())
            {
                case "A":
                    return 10;
                case "B":
                    return 11;
                case "C":
                    return 12;
                case "D":
                    return 13;
                case "E":
                    return 14;
                case "F":
                    return 15;
                default:
                    return int.Parse(strHex);
            }
        }

        /// <summary>
        /// HexValue->Color
        /// </summary>
        public static Color HexToColor(string hexColor)
        {
            hexColor = hexColor.Trim();
            if (hexColor != string.Empty)
            {
                if (hexColor[0] == '#')
                    hexColor = hexColor.Substring(1, hexColor.Length - 1);
                // At least six characters are needed after the '#', or Substring throws.
                // Characters after the sixth are ignored.
                string r = hexColor.Substring(0, 2);
                string g = hexColor.Substring(2, 2);
                string b = hexColor.Substring(4, 2);

                // For "#1A2B3C", "1A" gives 16*1+10=26, "2B" gives 43 and "3C" gives 60.
                r = Convert.ToString(16 * GetIntFromHex(r.Substring(0, 1)) + GetIntFromHex(r.Substring(1, 1)));
                g = Convert.ToString(16 * GetIntFromHex(g.Substring(0, 1)) + GetIntFromHex(g.Substring(1, 1)));
                b = Convert.ToString(16 * GetIntFromHex(b.Substring(0, 1)) + GetIntFromHex(b.Substring(1, 1)));

                // Empty or whitespace-only input returns Color.Empty in the else branch below, and
                // null input throws at Trim.
                return Color.FromArgb(Convert.ToInt32(r), Convert.ToInt32(g), Convert.ToInt32(b));
            }
            else
                return Color.Empty;
        }
    }
}
