// Stand-in for Microsoft.VisualBasic.Compatibility (absent from Mono): the VB6 helpers that the VB parts call,
// as the module Microsoft.VisualBasic.Compatibility.VB6.Support (reached as VB6.X and VB6.Support.X).
// Format follows VB6 format strings: for dates, m/mm after an hour token and n/nn are minutes, other m
// tokens months, tokens without regard to case; numbers take the digit patterns (0, #, ., ,, %).
// ImageToIPicture hands back the GDI+ image itself: there is no OLE picture under Mono.
using System;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

// Above the framework's reference assembly of the same name (10.0.0.0), so that the build resolves to this one.
[assembly: System.Reflection.AssemblyVersion("10.0.0.1")]

namespace Microsoft.VisualBasic.Compatibility.VB6
{
    public enum MouseButtonConstants
    {
        LeftButton = 1,
        RightButton = 2,
        MiddleButton = 4,
    }

    [StandardModule]
    public static class Support
    {
        /// <summary>A copy of the array (as VB6 copies an array assigned to a Variant); Nothing for Nothing.</summary>
        public static Array CopyArray(Array SourceArray)
        {
            return SourceArray == null ? null : (Array)SourceArray.Clone();
        }

        /// <summary>The text of item Index of a ListBox or ComboBox.</summary>
        public static string GetItemString(Control List, int Index)
        {
            var listBox = List as ListBox;
            if (listBox != null) return listBox.GetItemText(listBox.Items[Index]);
            var comboBox = List as ComboBox;
            if (comboBox != null) return comboBox.GetItemText(comboBox.Items[Index]);
            throw new ArgumentException("GetItemString needs a ListBox or a ComboBox.", "List");
        }

        public static object ImageToIPicture(Image Image)
        {
            return Image;
        }

        public static object ImageToIPictureDisp(Image Image)
        {
            return Image;
        }

        public static float TwipsPerPixelX()
        {
            using (Graphics g = Graphics.FromHwnd(IntPtr.Zero)) return 1440f / g.DpiX;
        }

        public static float TwipsPerPixelY()
        {
            using (Graphics g = Graphics.FromHwnd(IntPtr.Zero)) return 1440f / g.DpiY;
        }

        public static string Format(object Expression, string Style = "")
        {
            if (Expression == null || Expression is DBNull) return "";
            var text = Expression as string;
            if (text != null)
            {
                double number;
                DateTime date;
                if (double.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, out number)) Expression = number;
                else if (DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, out date)) Expression = date;
                else return text;
            }
            if (string.IsNullOrEmpty(Style)) return Conversions.ToString(Expression);
            // Named date styles such as "Short Date" or "Long Time" get no special handling in
            // this stub, unlike VB6: FormatDate reads them letter by letter as tokens.
            if (Expression is DateTime) return FormatDate((DateTime)Expression, Style);
            // With a style, VB6 formats Booleans by named styles such as "Yes/No" or "On/Off";
            // this stub ignores the style and gives True or False.
            if (Expression is bool) return Conversions.ToString(Expression);
            // VB6's named number styles such as "Currency", "Fixed" or "Percent" are not handled
            // as VB6 handles them: the style goes straight to .NET's custom numeric format.
            return Convert.ToDouble(Expression, CultureInfo.CurrentCulture).ToString(Style, CultureInfo.CurrentCulture);
        }

        private static string FormatDate(DateTime value, string style)
        {
            DateTimeFormatInfo info = CultureInfo.CurrentCulture.DateTimeFormat;
            bool twelveHour = style.IndexOf("AM/PM", StringComparison.OrdinalIgnoreCase) >= 0;
            var result = new StringBuilder();
            bool afterHour = false;
            int i = 0;
            while (i < style.Length)
            {
                char c = style[i];
                char lower = char.ToLowerInvariant(c);
                int run = 1;
                while (i + run < style.Length && char.ToLowerInvariant(style[i + run]) == lower) run++;
                switch (lower)
                {
                    case 'd':
                        if (run == 1) result.Append(value.Day);
                        else if (run == 2) result.Append(value.ToString("dd", info));
                        else if (run == 3) result.Append(info.GetAbbreviatedDayName(value.DayOfWeek));
                        else result.Append(info.GetDayName(value.DayOfWeek));
                        break;
                    case 'm':
                        if (afterHour && run <= 2) result.Append(run == 1 ? value.Minute.ToString(info) : value.ToString("mm", info));
                        else if (run == 1) result.Append(value.Month);
                        else if (run == 2) result.Append(value.ToString("MM", info));
                        else if (run == 3) result.Append(info.GetAbbreviatedMonthName(value.Month));
                        else result.Append(info.GetMonthName(value.Month));
                        break;
                    case 'n':
                        result.Append(run == 1 ? value.Minute.ToString(info) : value.ToString("mm", info));
                        break;
                    case 'y':
                        if (run == 1) result.Append(value.DayOfYear);
                        else if (run < 4) result.Append(value.ToString("yy", info));
                        else result.Append(value.ToString("yyyy", info));
                        break;
                    case 'h':
                        int hour = twelveHour ? (value.Hour + 11) % 12 + 1 : value.Hour;
                        result.Append(run == 1 ? hour.ToString(info) : hour.ToString("00", info));
                        break;
                    case 's':
                        result.Append(run == 1 ? value.Second.ToString(info) : value.ToString("ss", info));
                        break;
                    // Only AM/PM is recognized here; VB6's A/P and AMPM forms are not.
                    case 'a':
                        if (string.Compare(style, i, "AM/PM", 0, 5, StringComparison.OrdinalIgnoreCase) == 0)
                        {
                            string half = value.Hour < 12 ? "AM" : "PM";
                            result.Append(char.IsLower(c) ? half.ToLowerInvariant() : half);
                            run = 5;
                        }
                        else result.Append(c, run);
                        break;
                    case '/':
                        result.Append(info.DateSeparator);
                        run = 1;
                        break;
                    case ':':
                        result.Append(info.TimeSeparator);
                        run = 1;
                        break;
                    case '\\':
                        if (i + 1 < style.Length) result.Append(style[i + 1]);
                        run = 2;
                        break;
                    case '"':
                        int close = style.IndexOf('"', i + 1);
                        if (close < 0) close = style.Length;
                        result.Append(style, i + 1, close - i - 1);
                        run = close - i + 1;
                        break;
                    // VB6 tokens such as q (quarter), w and ww (weekday, week) and c fall through
                    // here and are copied literally, where VB6 replaces them.
                    default:
                        result.Append(c, run);
                        break;
                }
                if (lower == 'h') afterHour = true;
                else if ("dmyns".IndexOf(lower) >= 0) afterHour = false;
                i += run;
            }
            return result.ToString();
        }
    }
}
