// Writes image.resources: a blank 16x16 placeholder for every name of UIResource.ImgName, in that
// order (.ico names as icons, the rest as bitmaps), a flat light square with a thin darker frame so
// that an image-only tool bar button is seen, and the window icons Talrelia1.Ico and Talrelia2.Ico,
// transparent. Build and run from 005_UI:
//   mcs -out:MakeImageResources.exe -r:System.Drawing.dll -r:System.Windows.Forms.dll tools/MakeImageResources.cs src/UIResource.cs
//   mono MakeImageResources.exe image.resources
using System;
using System.Drawing;
using System.IO;
using System.Resources;

static class MakeImageResources
{
    static void Main(string[] args)
    {
        using (ResourceWriter writer = new ResourceWriter(args[0]))
        {
            foreach (string name in UI.UIResource.ImgName)
                writer.AddResource(name, name.EndsWith(".ico") ? (object)BlankIcon(true) : Square());
            writer.AddResource("Talrelia1.Ico", BlankIcon(false));
            writer.AddResource("Talrelia2.Ico", BlankIcon(false));
        }
    }

    static readonly Color Light = Color.FromArgb(0xFA, 0xFA, 0xFA), Frame = Color.FromArgb(0x90, 0x90, 0x90);

    static Bitmap Square()
    {
        Bitmap b = new Bitmap(16, 16);
        using (Graphics g = Graphics.FromImage(b))
        {
            g.Clear(Light);
            using (Pen p = new Pen(Frame)) g.DrawRectangle(p, 0, 0, 15, 15);
        }
        return b;
    }

    // One 16x16 1-bit image: the square (frame in colour 0, inside in colour 1), or every pixel
    // transparent by its mask.
    static Icon BlankIcon(bool square)
    {
        MemoryStream ms = new MemoryStream();
        BinaryWriter w = new BinaryWriter(ms);
        w.Write((short)0); w.Write((short)1); w.Write((short)1);            // ICONDIR
        w.Write((byte)16); w.Write((byte)16); w.Write((byte)2); w.Write((byte)0);
        w.Write((short)1); w.Write((short)1); w.Write(40 + 8 + 64 + 64); w.Write(22);
        w.Write(40); w.Write(16); w.Write(32); w.Write((short)1); w.Write((short)1);   // BITMAPINFOHEADER
        w.Write(0); w.Write(64 + 64); w.Write(0); w.Write(0); w.Write(2); w.Write(0);
        w.Write(square ? Frame.ToArgb() & 0xFFFFFF : 0); w.Write(square ? Light.ToArgb() & 0xFFFFFF : 0xFFFFFF);   // palette
        for (int y = 0; y < 16; y++)                                               // colours, rows of 4 bytes
            w.Write(square && y > 0 && y < 15 ? 0x0000FE7F : 0);
        for (int i = 0; i < 64; i++) w.Write((byte)(square ? 0 : 0xFF));           // AND mask
        ms.Position = 0;
        return new Icon(ms);
    }
}
