// Writes image.resources: a blank 16x16 placeholder for every name of UIResource.ImgName, in that
// order (.ico names as icons, the rest as bitmaps), and the window icons Talrelia1.Ico and
// Talrelia2.Ico. Build and run from 005_UI:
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
                writer.AddResource(name, name.EndsWith(".ico") ? (object)BlankIcon() : new Bitmap(16, 16));
            writer.AddResource("Talrelia1.Ico", BlankIcon());
            writer.AddResource("Talrelia2.Ico", BlankIcon());
        }
    }

    // One 16x16 1-bit image, every pixel transparent by its mask.
    static Icon BlankIcon()
    {
        MemoryStream ms = new MemoryStream();
        BinaryWriter w = new BinaryWriter(ms);
        w.Write((short)0); w.Write((short)1); w.Write((short)1);            // ICONDIR
        w.Write((byte)16); w.Write((byte)16); w.Write((byte)2); w.Write((byte)0);
        w.Write((short)1); w.Write((short)1); w.Write(40 + 8 + 64 + 64); w.Write(22);
        w.Write(40); w.Write(16); w.Write(32); w.Write((short)1); w.Write((short)1);   // BITMAPINFOHEADER
        w.Write(0); w.Write(64 + 64); w.Write(0); w.Write(0); w.Write(2); w.Write(0);
        w.Write(0); w.Write(0xFFFFFF);                                             // palette
        w.Write(new byte[64]);                                                     // colours
        for (int i = 0; i < 64; i++) w.Write((byte)0xFF);                          // AND mask
        ms.Position = 0;
        return new Icon(ms);
    }
}
