/*
 * PitchList stores a row's hole pitches as plain doubles, and PitchListConverter turns such a list
 * into and from space-separated text using the given culture, or the current one when none is
 * given. PitchListEditor shows a modal dialog with one pitch per line. It builds the dialog text
 * with the converter's ConvertTo and, on OK, reads the text back with ConvertFrom, so both
 * directions share one format.
 */
namespace TALLENEX.Applications.Cam.Drawing
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Drawing.Design;
	using System.Globalization;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;

	/// <summary>
	/// The distances between successive hole centres of a row, in millimetres.
	/// </summary>
	public class PitchList : List<double>
	{
	}

	/// <summary>
	/// Shows a PitchList as its pitches separated by spaces ("70 70 100") and reads it back.
	/// </summary>
	public class PitchListConverter : TypeConverter
	{
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
		}

		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			string text = value as string;
			if (text == null)
				return base.ConvertFrom(context, culture, value);
			PitchList pitches = new PitchList();
			// Splits on spaces, tabs, line breaks and semicolons and drops empty pieces, so "70
			// 70\r\n100" gives [70, 70, 100] and blank text gives an empty list; a piece that is
			// not a number makes double.Parse throw.
			foreach (string item in text.Split(new char[] { ' ', '\t', '\r', '\n', ';' }, StringSplitOptions.RemoveEmptyEntries))
				pitches.Add(double.Parse(item, NumberStyles.Float, culture ?? CultureInfo.CurrentCulture));
			return pitches;
		}

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			PitchList pitches = value as PitchList;
			if (destinationType == typeof(string) && pitches != null)
				return string.Join(" ", pitches.ConvertAll(p => p.ToString(culture ?? CultureInfo.CurrentCulture)).ToArray());
			return base.ConvertTo(context, culture, value, destinationType);
		}
	}

	/// <summary>
	/// Edits a PitchList in a dialog, one pitch a line.
	/// </summary>
	public class PitchListEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			IWindowsFormsEditorService service = provider == null ? null : (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
			// With no editor service the value comes back unchanged and no dialog is shown.
			if (service == null)
				return value;

			PitchListConverter converter = new PitchListConverter();
			using (Form form = new Form())
			{
				TextBox box = new TextBox();
				box.Multiline = true;
				box.Dock = DockStyle.Fill;
				// A null value shows as an empty box; turning spaces into line breaks lists one
				// pitch per line, and ConvertFrom also splits on line breaks, so the text reads
				// back.
				box.Text = ((string)converter.ConvertTo(context, CultureInfo.CurrentCulture, value ?? new PitchList(), typeof(string))).Replace(" ", Environment.NewLine);
				Button ok = new Button();
				ok.Text = "OK";
				ok.Dock = DockStyle.Bottom;
				ok.DialogResult = DialogResult.OK;
				form.Controls.Add(box);
				form.Controls.Add(ok);
				form.Text = context != null && context.PropertyDescriptor != null ? context.PropertyDescriptor.DisplayName : string.Empty;
				// Only OK parses the box text; closing the dialog any other way keeps the old
				// value.
				if (service.ShowDialog(form) == DialogResult.OK)
					return converter.ConvertFrom(context, CultureInfo.CurrentCulture, box.Text);
			}
			return value;
		}
	}
}
