/*
 * Writes a resource file beside the Branding assembly, loads the plug-in by path through
 * CreateNetObjectFrom, and checks that IBranding returns text, integers, colours and an image from
 * that file. It also checks that the caller's default comes back when a key is missing or its
 * value doesn't convert. xUnit builds a new instance for each test, so each test writes the file
 * again and Dispose removes it.
 */
using System;
using System.Drawing;
using System.IO;
using System.Resources;
using UCClient.Interfaces;
using Xunit;

namespace BrandingLib.Tests
{
    public class BrandingTests : IDisposable
    {
        private readonly string file;

        public BrandingTests()
        {
            // The plug-in reads Branding.Resources from beside its own DLL.
            file = Path.Combine(Path.GetDirectoryName(typeof(Branding).Assembly.Location), "Branding.Resources");
            // A 3x2 bitmap with one red pixel lets the test check that size and pixel content
            // survive the round trip, not just that an image exists.
            using (var logo = new Bitmap(3, 2))
            using (var writer = new ResourceWriter(file))
            {
                logo.SetPixel(1, 1, Color.Red);
                // The test expects Id to be "acme.Phone", built from PARTNERID and
                // APPLICATIONDISPLAYNAME.
                writer.AddResource("PARTNERID", "acme");
                writer.AddResource("APPLICATIONDISPLAYNAME", "Phone");
                writer.AddResource("TITLE", "Acme Phone");
                // Stored as the string "4", so GetInteger has to parse it.
                writer.AddResource("MAXLINES", "4");
                writer.AddResource("BACKCOLOR", "#102030");
                // This is the text Color.ToString() gives for a colour that has no name.
                writer.AddResource("FORECOLOR", "Color [A=128, R=1, G=2, B=3]");
                writer.AddResource("LOGO", logo);
            }
        }

        public void Dispose()
        {
            File.Delete(file);
        }

        /// <summary>Loads the plug-in the way 019/041 do: the class BrandingLib.Branding from the DLL's path.</summary>
        private static IBranding Load()
        {
            return (IBranding)UCClient.Common.CreateNetObjectFrom(typeof(Branding).Assembly.Location, "BrandingLib.Branding");
        }

        [Fact]
        public void PluginGivesTextColourImageAndDefaults()
        {
            IBranding branding = Load();
            // Keys are asked for as "Title" and "MaxLines" but stored as TITLE and MAXLINES, so
            // the lookup must ignore case.
            Assert.Equal("acme.Phone", branding.Id);
            Assert.Equal("Acme Phone", branding.GetText("Title", "x"));
            Assert.Equal(4, branding.GetInteger("MaxLines", 1));
            // Only the ARGB values are compared, so a colour's name or known-colour state doesn't
            // affect the result.
            Assert.Equal(Color.FromArgb(0x10, 0x20, 0x30).ToArgb(), branding.GetColor("BackColor", Color.Empty).ToArgb());
            Image logo = branding.GetImage("LOGO", null);
            Assert.Equal(new Size(3, 2), logo.Size);
            Assert.Equal(Color.Red.ToArgb(), ((Bitmap)logo).GetPixel(1, 1).ToArgb());

            Assert.Equal("none", branding.GetText("Missing", "none"));
            // "Acme Phone" is not an integer or a colour, so the defaults 7 and Green come back.
            Assert.Equal(7, branding.GetInteger("Title", 7));
            Assert.Equal(Color.Green, branding.GetColor("Title", Color.Green));
            Assert.Null(branding.GetImage("Missing", null));
        }

        [Fact]
        public void ColourInBracketForm()
        {
            Assert.Equal(Color.FromArgb(128, 1, 2, 3), Load().GetColor("ForeColor", Color.Empty));
        }
    }
}
