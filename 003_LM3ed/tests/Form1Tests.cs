/*
 * Tests the whole dump in Form1's constructor from start to finish. Each test plants a few bytes
 * in zero-filled ROM images, and Dump writes these images and two small character tables into a
 * fresh temporary folder. Dump then makes that folder the current directory while Form1 is
 * constructed and reads back the trans table from LM3.db beside the application. The assertions
 * check the stored text, the hex listing and the old-translation columns for each start offset.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace LM3ed.Tests
{
    // Each test runs the program's whole dump (the Form1 constructor) in a folder of made-up files.
    public class Form1Tests
    {
        /// <summary>
        /// Codes 92 and 93 map to &lt; and &gt;, so each stored Japanese segment reads as text
        /// between those marks; 0100 and 0102 are two-byte entries.
        /// </summary>
        const string JapTable = "41=A\n42=B\n92=<\n93=>\n0100=X\n0102=K\n";
        /// <summary>
        /// Here the same codes 92 and 93 map to ( and ), which is why the expected old-translation
        /// text is wrapped in parentheses.
        /// </summary>
        const string EngTable = "61=a\n62=b\n92=(\n93=)\n";

        /// <summary>
        /// Returns a zero-filled array of size bytes with bytes placed from offset at; CopyTo
        /// throws if they run past the end.
        /// </summary>
        static byte[] Rom(int size, int at, params byte[] bytes)
        {
            byte[] rom = new byte[size];
            bytes.CopyTo(rom, at);
            return rom;
        }

        // Runs the dump and returns each stored row as start -> {text, hex, oldhex, oldtext}.
        static Dictionary<int, string[]> Dump(byte[] original, byte[] old)
        {
            // A fresh GUID per call gives every test its own folder.
            string dir = Path.Combine(Path.GetTempPath(), "lm3ed-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.WriteAllBytes(Path.Combine(dir, "Original.sfc"), original);
            File.WriteAllBytes(Path.Combine(dir, "old.sfc"), old);
            File.WriteAllText(Path.Combine(dir, "jap.tbl"), JapTable);
            File.WriteAllText(Path.Combine(dir, "eng.tbl"), EngTable);
            string db = Application.StartupPath + "\\LM3.db";
            // Deleting the database first means the rows read below come only from this run.
            File.Delete(db);
            string before = Environment.CurrentDirectory;
            // The input files exist only in dir, so it must be the current directory while Form1
            // is built; finally restores the old directory even if the constructor throws.
            Environment.CurrentDirectory = dir;
            try { new Form1().Dispose(); }
            finally { Environment.CurrentDirectory = before; }

            var rows = new Dictionary<int, string[]>();
            using (var cn = new SQLiteConnection("data source=" + db))
            {
                cn.Open();
                // Rows are keyed by start, so if two rows shared a start, the one read later would
                // replace the earlier one.
                var reader = new SQLiteCommand("SELECT `start`, `text`, `hex`, `oldhex`, `oldtext` FROM `trans`", cn).ExecuteReader();
                while (reader.Read())
                    rows[reader.GetInt32(0)] = new[] { reader[1] as string, reader[2] as string, reader[3] as string, reader[4] as string };
                reader.Close();
            }
            return rows;
        }

        static Dictionary<int, string[]> DialogueDump()
        {
            // Zeros split this into segments at 5000 (92 41 93), 5004 (41 42) and 5007 (92 42 93);
            // only the middle one lacks the dialogue marks.
            byte[] original = Rom(6000, 5000, 0x92, 0x41, 0x93, 0, 0x41, 0x42, 0, 0x92, 0x42, 0x93);
            // At 5007 the old image has four bytes, 92 62 62 93, which is one more than
            // Original.sfc's segment there.
            byte[] old = Rom(6000, 5000, 0x92, 0x61, 0x93, 0, 0x61, 0x62, 0, 0x92, 0x62, 0x62, 0x93);
            return Dump(original, old);
        }

        [Fact]
        public void StoresTheJapaneseTextOfEachSegmentWithBothDialogueMarks()
        {
            var rows = DialogueDump();
            // Start 5004 is absent, so the segment without marks is not stored.
            Assert.Equal(new[] { 5000, 5007 }, new SortedSet<int>(rows.Keys));
            Assert.Equal("<A>", rows[5000][0]);
            Assert.Equal("<B>", rows[5007][0]);
        }

        [Fact]
        public void StoresTheHexListingOfEachStoredRange()
        {
            var rows = DialogueDump();
            Assert.Equal("[92][41][93]", rows[5000][1]);
            Assert.Equal("[92][42][93]", rows[5007][1]);
        }

        [Fact]
        public void StoresTheSameRangesOfTheOldTranslation()
        {
            var rows = DialogueDump();
            Assert.Equal(new[] { "[92][61][93]", "(a)" }, new[] { rows[5000][2], rows[5000][3] });
            // The range ends where Original.sfc's segment ends, not at old.sfc's own zero.
            Assert.Equal(new[] { "[92][62][62]", "(bb" }, new[] { rows[5007][2], rows[5007][3] });
        }

        [Fact]
        public void JoinsALeadByteOfOneToEightWithTheNextByte()
        {
            // 01 02 is one code; 08 B2 is past the table's end, so 08 is a space and B2 stands alone.
            var rows = Dump(Rom(6000, 5000, 0x92, 0x01, 0x02, 0x08, 0xB2, 0x93), new byte[6000]);
            // B2 appears in the hex listing but adds nothing to the text.
            Assert.Equal("<K >", rows[5000][0]);
            Assert.Equal("[92][0102][08][B2][93]", rows[5000][1]);
        }

        [Fact]
        public void KeepsTheTwoArgumentBytesOfAnFFControl()
        {
            var rows = Dump(Rom(6000, 5000, 0x92, 0xFF, 0x00, 0x05, 0x41, 0x93),
                            Rom(6000, 5000, 0x92, 0xFF, 0x00, 0x05, 0x61, 0x93));
            // The three bytes FF 00 05 become one text token, FF0005, and an angle-bracketed group
            // in the hex listing.
            Assert.Equal("<<FF0005>A>", rows[5000][0]);
            Assert.Equal("[92]<[FF][00][05]>[41][93]", rows[5000][1]);
            Assert.Equal(new[] { "[92]<[FF][00][05]>[61][93]", "(<[FF][00][05]>a)" }, new[] { rows[5000][2], rows[5000][3] });
        }

        [Fact]
        public void AZeroAfterALeadByteOrNearAnFFDoesNotEndASegment()
        {
            var rows = Dump(Rom(6000, 5000, 0x92, 0x01, 0x00, 0xFF, 0x05, 0x00, 0x41, 0x93), new byte[6000]);
            // The zeros after 01 and inside FF 05 00 are read as parts of codes, so everything up
            // to 93 stays one row at 5000.
            Assert.Equal(new[] { 5000 }, rows.Keys);
            Assert.Equal("<X<FF0500>A>", rows[5000][0]);
        }

        [Fact]
        public void ExpandsTheDictionaryCodesOfTheOldTranslation()
        {
            // The image is 0x24800 bytes so that the pointer and entry offsets below fit.
            byte[] old = Rom(0x24800, 5000, 0x92, 0x0A, 0x01, 0x0B, 0x00, 0x93);
            old[0x24202] = 0x10; old[0x24203] = 0xC5;   // 0A 01 -> 0x24600 + 0x10
            old[0x24400] = 0x20; old[0x24401] = 0xC6;   // 0B 00 -> 0x24600 + 0x20 + 0x100
            // Each entry ends with the byte 14, which does not appear in the expected text.
            new byte[] { 0x61, 0x62, 0x14 }.CopyTo(old, 0x24610);
            new byte[] { 0x62, 0x20, 0x61, 0x14 }.CopyTo(old, 0x24720);
            // Original.sfc's segment is six bytes, so the old range covers all of 92 0A 01 0B 00
            // 93.
            var rows = Dump(Rom(6000, 5000, 0x92, 0x41, 0x42, 0x41, 0x42, 0x93), old);
            Assert.Equal("[92]<[0A][01]><[0B][00]>[93]", rows[5000][2]);
            // The first entry gives ab, and the second, at 0x24600 + 0x120 = 0x24720, gives b a.
            Assert.Equal("(abb a)", rows[5000][3]);
        }
    }
}
