// Stand-in for the saved state of an ActiveX control (a designer's OcxState in the .resx). The .resx stores it as
// plain text, read through this type's converter:
//   <data name="contextMenuBar.OcxState" type="AxInterop.OcxText, Stubs.Controls" xml:space="preserve">
//     <value>...text...</value>
//   </data>
// The control that receives it reads the text (the ActiveBar stand-in reads its layout from it, see ActiveBar.cs).
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

namespace AxInterop
{
    [TypeConverter(typeof(OcxTextConverter))]
    public class OcxText : AxHost.State
    {
        public OcxText(string text) : base(new MemoryStream(), 1, false, null)
        {
            Text = text ?? "";
        }

        public string Text { get; }

        // Text of a state handed to a control, "" for none or for a state that is not plain text.
        public static string Of(AxHost.State state)
        {
            return (state as OcxText)?.Text ?? "";
        }
    }

    public class OcxTextConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            return value is string s ? new OcxText(s) : base.ConvertFrom(context, culture, value);
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return destinationType == typeof(string) || base.CanConvertTo(context, destinationType);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            return destinationType == typeof(string) && value is OcxText t ? t.Text : base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
