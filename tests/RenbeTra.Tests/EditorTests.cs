using System;
using System.Windows.Forms;
using RenbeTra.SmartFieldPackEditor.Duration;
using RenbeTra.SmartFieldPackEditor.IpAddressPack;
using RenbeTra.SmartFieldPackEditor.LatitudeLongitude;
using Xunit;

namespace RenbeTra.Tests
{
	public class EditorTests
	{
		[Fact]
		public void DurationTypedIntoTimeSpanEditor()
		{
			TimeSpanEditor editor = new TimeSpanEditor();
			editor.Format = TimeSpanEditor.TimeSpanEditorFormat.Custom;
			editor.CustomFormat = "hh:mm:ss";
			editor.MaxDuration = TimeSpan.FromHours(99);
			editor.JumpToNextFieldOnEdition = true;
			using (new Host(editor))
			{
				editor.Focus();
				editor.SelectFirstEditableField();
				Host.Type(editor, "013045");
				Assert.Equal(new TimeSpan(1, 30, 45), editor.Value);
			}
		}

		[Fact]
		public void AFramesOnlyFormatTakesAMaximumDuration()
		{
			TimeSpanEditor editor = new TimeSpanEditor();
			editor.Format = TimeSpanEditor.TimeSpanEditorFormat.Custom;
			editor.CustomFormat = "v25";
			editor.MaxDuration = TimeSpan.FromHours(1);
			using (new Host(editor))
			{
				editor.Focus();
				editor.SelectFirstEditableField();
				Host.Type(editor, "05");
				Assert.Equal(TimeSpan.FromSeconds(0.2), editor.Value);
			}
		}

		[Fact]
		public void LatitudeAndLongitudeTypedIntoLatLongEditor()
		{
			LatLongEditor editor = new LatLongEditor();
			editor.VisibleFields = LatLongEditor.VisibleFieldsMode.DegMin;
			editor.LatitudeVisibility = true;
			editor.LongitudeVisibility = true;
			editor.JumpToNextFieldOnEdition = true;
			editor.Width = 250;
			using (new Host(editor))
			{
				editor.Latitude = 10m;
				editor.Longitude = 10m;
				editor.Focus();
				editor.SelectFirstEditableField();
				// sign, degrees, minutes of the latitude; then of the longitude
				Host.Type(editor, "S4530W00715");
				Assert.Equal(-45.5m, editor.Latitude);
				Assert.Equal(-7.25m, editor.Longitude);
			}
		}

		[Fact]
		public void IpAddressSetAndReadBack()
		{
			IpAddressEditor editor = new IpAddressEditor();
			using (new Host(editor))
			{
				editor.SetAddress(192, 168, 1, 20);
				byte a, b, c, d;
				editor.GetAddress(out a, out b, out c, out d);
				Assert.Equal(new byte[] { 192, 168, 1, 20 }, new[] { a, b, c, d });
				Assert.Equal(0xC0A80114u, editor.GetAddress());

				Assert.Throws<OverflowException>(() => editor.Text = "10.0.0.99999999999");
				editor.Text = "10.0.0.1";
				Assert.Equal(0x0A000001u, editor.GetAddress());
			}
		}
	}
}
