/*
 * Extracts text from two ROM images into an SQLite table while the form is being constructed, then
 * closes the window. starter scans Original.sfc from offset 5000 and splits it at zero bytes that
 * are not part of a multi-byte code. It decodes each segment through the jap.tbl character table
 * and stores segments that have text as rows keyed by their start and end offsets. dbCheck then
 * adds a bracketed byte listing for each stored range. getOld decodes the same ranges in old.sfc
 * through eng.tbl, expanding dictionary references. The passes share the character arrays and
 * LM3.db, and the later passes only work on rows starter created.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Data.SQLite;

namespace LM3ed
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Indexed by a one- or two-byte code read as a big-endian number; 2226 bounds the two-byte
        /// codes getText accepts. Slots with no table entry stay null, and appending null to a
        /// string adds nothing.
        /// </summary>
        private string[] jtabchr = new string[2226]; //All characters 
        /// <summary>
        /// Indexed by a single byte value; LoadEtable fills slots 0 to 256 with bracketed-hex
        /// placeholders before eng.tbl overrides them.
        /// </summary>
        private string[] etabchr = new string[2226]; //All eng characters
        /// <summary>
        /// starter, dbCheck and getOld run before InitializeComponent, so the whole dump into the
        /// database finishes before any window exists.
        /// </summary>
        public Form1()
        {
            // starter creates the table and its rows, so it must run first; dbCheck and getOld
            // only read back and update the ranges starter stored.
            starter();
            dbCheck();
            getOld();
            InitializeComponent();
        }

        /// <summary>
        /// Parses hex digits with no prefix, e.g. "021A" gives 538; a non-hex string throws
        /// FormatException.
        /// </summary>
        int HexToDec(string hex)
        {
            return Int32.Parse(hex, System.Globalization.NumberStyles.HexNumber);
        }

        /// <summary>
        /// Formats as at least two uppercase hex digits, e.g. 10 gives "0A"; callers join these
        /// pieces to build byte listings and the multi-byte values passed to HexToDec.
        /// </summary>
        string DecToHex(int dec)
        {
            return String.Format("{0:x2}", dec).ToUpper();
        }

        /// <summary>
        /// Each line is split at '=': the text before it is the hex code used as the array index,
        /// and the trimmed text after it is the character. A line with no '=' throws at found[1],
        /// and a code of 2226 or more throws IndexOutOfRangeException.
        /// </summary>
        void LoadJtable()
        {
            using (StreamReader sr = new StreamReader("jap.tbl"))
            {
                while (!sr.EndOfStream)
                {
                    string[] found = sr.ReadLine().Split('=');
                    jtabchr[HexToDec(found[0])] = found[1].Trim();
                }
            }
        }

        void LoadEtable()
        {
            // Placeholders make any byte without an eng.tbl entry appear as its hex code in
            // brackets, e.g. 0x7C becomes "[7C]".
            for (int i = 0; i < 257; i++)
            {
                etabchr[i] = "[" + DecToHex(i) + "]";
            }
            using (StreamReader sr2 = new StreamReader("eng.tbl"))
            {
                while (!sr2.EndOfStream)
                {
                    string[] found = sr2.ReadLine().Split('=');
                    etabchr[HexToDec(found[0])] = found[1].Trim();
                }
            }

        }

        /// <summary>
        /// Decides whether the zero byte at num belongs to a longer code and so must not end a
        /// segment. It is true when the previous byte is a two-byte lead (1 to 8, see chkKanji) or
        /// when either of the two previous bytes is 0xFF, whose two argument bytes may be zero.
        /// </summary>
        bool specialChk(int num, byte[] theData)
        {
            if (chkKanji(theData[num - 1]))
            {
                return true;
            }
            if (ctrl(num, theData))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Update-then-insert for the decoded text of a range: the UPDATE changes every row with
        /// this start and end, and a new row is inserted only when none matched. The table has no
        /// unique key, so this order is what stops a rerun from adding a second row for the same
        /// range.
        /// </summary>
        void UpdateJap(int start, int end, string text, SQLiteConnection cn)
        {
            SQLiteCommand com0 = new SQLiteCommand("UPDATE `trans` SET `text`=@text, `update`=@update WHERE `start`=@start AND end=@end", cn);
            com0.Parameters.Add("@start", DbType.Int32).Value = start;
            com0.Parameters.Add("@end", DbType.Int32).Value = end;
            com0.Parameters.Add("@text", DbType.String).Value = text;
            com0.Parameters.Add("@update", DbType.DateTime).Value = DateTime.Now;
            int update = com0.ExecuteNonQuery();

            if (update == 0)
            {
                com0 = new SQLiteCommand("INSERT INTO `trans`(`text`,`start`,`end`,`update`) values(@text,@start,@end,@update)", cn);
                com0.Parameters.Add("@start", DbType.Int32).Value = start;
                com0.Parameters.Add("@end", DbType.Int32).Value = end;
                com0.Parameters.Add("@text", DbType.String).Value = text;
                com0.Parameters.Add("@update", DbType.DateTime).Value = DateTime.Now;
                com0.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Same update-then-insert order as UpdateJap, writing the bracketed byte listing to the
        /// hex column.
        /// </summary>
        void UpdateHex(int start, int end, string hex, SQLiteConnection cn)
        {
            SQLiteCommand com0 = new SQLiteCommand("UPDATE `trans` SET `hex`=@hex, `update`=@update WHERE `start`=@start AND end=@end", cn);
            com0.Parameters.Add("@start", DbType.Int32).Value = start;
            com0.Parameters.Add("@end", DbType.Int32).Value = end;
            com0.Parameters.Add("@hex", DbType.String).Value = hex;
            com0.Parameters.Add("@update", DbType.DateTime).Value = DateTime.Now;
            int update = com0.ExecuteNonQuery();

            if (update == 0)
            {
                com0 = new SQLiteCommand("INSERT INTO `trans`(`hex`,`start`,`end`,`update`) values(@hex,@start,@end,@update)", cn);
                com0.Parameters.Add("@start", DbType.Int32).Value = start;
                com0.Parameters.Add("@end", DbType.Int32).Value = end;
                com0.Parameters.Add("@hex", DbType.String).Value = hex;
                com0.Parameters.Add("@update", DbType.DateTime).Value = DateTime.Now;
                com0.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Stores the decoded old text for a range, updating matching rows first and inserting only
        /// when none exist.
        /// </summary>
        void UpdateOldText(int start, int end, string text, SQLiteConnection cn)
        {
            SQLiteCommand com0 = new SQLiteCommand("UPDATE `trans` SET `oldtext`=@text, `update`=@update WHERE `start`=@start AND end=@end", cn);
            com0.Parameters.Add("@start", DbType.Int32).Value = start;
            com0.Parameters.Add("@end", DbType.Int32).Value = end;
            com0.Parameters.Add("@text", DbType.String).Value = text;
            com0.Parameters.Add("@update", DbType.DateTime).Value = DateTime.Now;
            int update = com0.ExecuteNonQuery();

            if (update == 0)
            {
                com0 = new SQLiteCommand("INSERT INTO `trans`(`text`,`start`,`end`,`update`) values(@text,@start,@end,@update)", cn);
                com0.Parameters.Add("@start", DbType.Int32).Value = start;
                com0.Parameters.Add("@end", DbType.Int32).Value = end;
                com0.Parameters.Add("@text", DbType.String).Value = text;
                com0.Parameters.Add("@update", DbType.DateTime).Value = DateTime.Now;
                com0.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Stores the old image's byte listing in the oldhex column, with the same
        /// update-then-insert order.
        /// </summary>
        void UpdateOldHex(int start, int end, string hex, SQLiteConnection cn)
        {
            SQLiteCommand com0 = new SQLiteCommand("UPDATE `trans` SET `oldhex`=@hex, `update`=@update WHERE `start`=@start AND end=@end", cn);
            com0.Parameters.Add("@start", DbType.Int32).Value = start;
            com0.Parameters.Add("@end", DbType.Int32).Value = end;
            com0.Parameters.Add("@hex", DbType.String).Value = hex;
            com0.Parameters.Add("@update", DbType.DateTime).Value = DateTime.Now;
            int update = com0.ExecuteNonQuery();

            if (update == 0)
            {
                com0 = new SQLiteCommand("INSERT INTO `trans`(`oldhex`,`start`,`end`,`update`) values(@hex,@start,@end,@update)", cn);
                com0.Parameters.Add("@start", DbType.Int32).Value = start;
                com0.Parameters.Add("@end", DbType.Int32).Value = end;
                com0.Parameters.Add("@hex", DbType.String).Value = hex;
                com0.Parameters.Add("@update", DbType.DateTime).Value = DateTime.Now;
                com0.ExecuteNonQuery();
            }
        }

        void starter()
        {
            LoadJtable();
            byte[] theData = File.ReadAllBytes("Original.sfc");

            // Bytes before offset 5000 are never scanned, and the first segment starts there.
            int start = 5000;
            int end = 101;
            SQLiteConnection cn = new SQLiteConnection("data source=" + Application.StartupPath + "\\LM3.db");
            cn.Open();
            // The table is created only when absent, so a rerun keeps earlier rows and the upserts
            // overwrite their values.
            new SQLiteCommand("CREATE TABLE IF NOT EXISTS `trans` (`start` INTEGER, `end` INTEGER, `text` TEXT, `hex` TEXT, `oldhex` TEXT, `oldtext` TEXT, `update` DATETIME)", cn).ExecuteNonQuery();

            for (int counter1 = 5000; counter1 < theData.Length; counter1++)
            {
                // A zero byte ends a segment unless specialChk shows it is part of a multi-byte
                // code. The segment is [start, end), so the zero itself is excluded. E.g. text at
                // 5000 to 5009 followed by 00 at 5010 gives start 5000 and end 5010, and the next
                // segment starts at 5011.
                if (theData[counter1] == 00)
                {
                    bool skip = specialChk(counter1, theData);
                    if (!skip)
                    {
                        end = counter1;

                        string s = getText(start, end, theData);

                        // Parse Japanese table
                        if (s.Trim().Length > 0)
                        {
                            UpdateJap(start, end, s, cn);
                        }

                        // start moves past the terminator even when the segment had no text, so
                        // skipped segments still advance the scan.
                        start = counter1 + 1;
                    }


                }
            }
            cn.Close();

        }

        /// <summary>
        /// Writes, for every stored range, the listing from getText with hex set; the listing is
        /// kept even where the 0x92/0x93 rule blanks the text.
        /// </summary>
        void dbCheck()
        {
            LoadJtable();
            byte[] theData = File.ReadAllBytes("Original.sfc");
            List<int[]> ranges = new List<int[]>();
            SQLiteConnection cn = new SQLiteConnection("data source=" + Application.StartupPath + "\\LM3.db");
            cn.Open();

            SQLiteCommand com = new SQLiteCommand("SELECT `start`, `end` from `trans`", cn);

            // All ranges are read into memory and the reader is closed before any UPDATE runs on
            // the same connection.
            SQLiteDataReader sdr0 = com.ExecuteReader();

            while (sdr0.Read())
            {
                int[] pos = new int[] { sdr0.GetInt32(0), sdr0.GetInt32(1) };
                ranges.Add(pos);
            }
            sdr0.Close();

            foreach (int[] set in ranges)
            {
                UpdateHex(set[0], set[1], getText(set[0], set[1], theData, true), cn);
            }

            cn.Close();


        }

        /// <summary>
        /// The ranges come from Original.sfc and are read at the same offsets in old.sfc, decoded
        /// with eng.tbl instead of jap.tbl.
        /// </summary>
        void getOld()
        {
            LoadEtable();

            byte[] theData = File.ReadAllBytes("old.sfc");
            List<int[]> ranges = new List<int[]>();
            SQLiteConnection cn = new SQLiteConnection("data source=" + Application.StartupPath + "\\LM3.db");
            cn.Open();

            SQLiteCommand com = new SQLiteCommand("SELECT `start`, `end` from `trans`", cn);

            SQLiteDataReader sdr0 = com.ExecuteReader();

            while (sdr0.Read())
            {
                int[] pos = new int[] { sdr0.GetInt32(0), sdr0.GetInt32(1) };
                ranges.Add(pos);
            }
            sdr0.Close();

            foreach (int[] set in ranges)
            {
                string[] find = getOldText(set[0], set[1], theData);
                UpdateOldHex(set[0], set[1], find[0], cn);
                UpdateOldText(set[0], set[1], find[1], cn);
            }

            cn.Close();


        }

        /// <summary>
        /// Expands a two-byte dictionary reference such as "0B05": the first byte picks a half
        /// (0x0A gives 0, 0x0B gives 0x200), and the second byte times two indexes the pointer
        /// table. Traced: 0x24200 + 0x200 + 10 = 0x2440A. The byte there is the low offset and the
        /// next byte minus 0xC5 is the page, so entry = 0x24600 + low + page * 0x100.
        /// </summary>
        string getDTE(byte[] theData, string hex2parse)
        {
            int pointerTable = 0x24200;
            int entryText = 0x24600;
            int half = HexToDec(hex2parse.Substring(0, 2));
            int pointer = (HexToDec(hex2parse.Substring(2, 2)) * 2);
            if (half == 10)
            {
                half = 0;
            }
            else if (half == 11)
            {
                half = 0x200;
            }
            pointer = ((pointerTable + half) + pointer);
            int low = theData[pointer];
            int bank = theData[pointer + 1];
            bank -= 0xc5;
            int entry = ((entryText + low) + (bank * 0x100));
            bool reading = true;
            string str = "";
            int offset = 0;
            // Reads until byte 20 (decimal). 144 is a line break, 0xFF copies its two argument
            // bytes into a tag, and every other byte goes through etabchr.
            while (reading)
            {
                int code = theData[entry + offset];
                int arg1 = theData[(entry + offset) + 1];
                int arg2 = theData[(entry + offset) + 2];
                if (code == 20)
                {
                    reading = false;
                }
                else if (code == 144)
                {
                    str = str + "\r\n";
                }
                else if (code == 0x20)
                {
                    str = str + " ";
                }
                else if (code == 255)
                {
                    str = str + "<[FF][" + DecToHex(arg1) + "][" + DecToHex(arg2) + "]>";
                    offset += 2;
                }
                else
                {
                    str = str + etabchr[code];
                }

                offset++;
            }
            return str;
        }

        /// <summary>
        /// Decodes an old.sfc range with the English table and returns two strings: index 0 is the
        /// bracketed byte listing and index 1 is the readable text. Unlike getText, it never blanks
        /// the text.
        /// </summary>
        string[] getOldText(int start, int end, byte[] theData)
        {
            string[] ret = new string[2];
            string text = "";
            string listing = "";
            for (int i = start; i < end; i++)
            {

                // The four-byte sequence 32 07 03 10 is checked before any single-byte case and is
                // kept as one tag, consuming all four bytes.
                if (HexToDec(DecToHex(theData[i]) + DecToHex(theData[i + 1]) + DecToHex(theData[i + 2]) + DecToHex(theData[i + 3])) == 0x32070310)
                {
                    text += "<32070310>";
                    listing += "<[32][07][03][10]>";
                    i += 3;
                }
                else
                {
                    if (theData[i] == 0x90)
                    {
                        text += "\r\n";
                        listing += "[90]";
                    }
                    else if (theData[i] == 0x20)
                    {
                        text += " ";
                        listing += "[20]";
                    }
                    else if (theData[i] == 0xff)
                    {
                        listing = listing + "<[FF][" + DecToHex(theData[i + 1]) + "][" + DecToHex(theData[i + 2]) + "]>";
                        text = text + "<[FF][" + DecToHex(theData[i + 1]) + "][" + DecToHex(theData[i + 2]) + "]>";
                        i += 2;
                    }
                    else if (theData[i] == 10 || theData[i] == 11)
                    {
                        // Bytes 0x0A and 0x0B start a two-byte dictionary reference: the text gets
                        // the string expanded by getDTE, while the listing keeps the raw pair.
                        text += getDTE(theData, DecToHex(theData[i]) + DecToHex(theData[i + 1]));
                        listing = listing + "<[" + DecToHex(theData[i]) + "][" + DecToHex(theData[i + 1]) + "]>";
                        i += 1;
                    }
                    else
                    {
                        text += etabchr[theData[i]];
                        listing += "[" + DecToHex(theData[i]) + "]";
                    }
                }
            }
            ret[0] = listing;
            ret[1] = text;
            return ret;
        }

        string getText(int start, int end, byte[] theData)
        {
            return getText(start, end, theData, false);

        }

        /// <summary>
        /// Decodes [start, end) with the Japanese table and returns the listing when hex is true,
        /// otherwise the text. A byte from 1 to 8 leads a two-byte code, e.g. 02 1A gives 0x021A =
        /// 538 and jtabchr[538]. Pairs up to 0x08FF can exceed the 2226-slot table, so those fall
        /// through to the single-byte branches.
        /// </summary>
        string getText(int start, int end, byte[] theData, bool hex)
        {
            string text = "";
            string listing = "";
            bool has92 = false;
            bool has93 = false;
            for (int i = start; i < end; i++)
            {
                int code = HexToDec(DecToHex(theData[i]) + DecToHex(theData[i + 1]));
                if (chkKanji(theData[i]) && code < 2226)
                {
                    listing = listing + "[" + DecToHex(theData[i]) + DecToHex(theData[i + 1]) + "]";
                    text += jtabchr[code];
                    i++;
                }
                else if (theData[i] == 0x90)
                {
                    text += "\r\n";
                    listing += "[90]";
                }
                else if (theData[i] == 0x20)
                {
                    text += " ";
                    listing += "[20]";
                }
                else if (theData[i] == 0x08)
                {
                    text += " ";
                    listing += "[08]";
                }
                else if (HexToDec(DecToHex(theData[i]) + DecToHex(theData[i + 1]) + DecToHex(theData[i + 2]) + DecToHex(theData[i + 3])) == 0x32070310)
                {
                    text += "<32070310>";
                    listing += "<[32][07][03][10]>";
                    i += 3;
                }
                else if (theData[i] == 0xff)
                {
                    text = text + "<FF" + DecToHex(theData[i + 1]) + DecToHex(theData[i + 2]) + ">";
                    listing = listing + "<[FF][" + DecToHex(theData[i + 1]) + "][" + DecToHex(theData[i + 2]) + "]>";
                    i += 2;
                }
                else
                {
                    text += jtabchr[theData[i]];
                    listing = listing + "[" + DecToHex(theData[i]) + "]";
                }


                // These checks see the byte at i after any multi-byte step has advanced it, i.e.
                // the last byte of the code just handled.
                if (theData[i] == 0x92)
                {
                    has92 = true;
                }
                if (theData[i] == 0x93)
                {
                    has93 = true;
                }
            }
            // Text is cleared unless both 0x92 and 0x93 occurred, and starter then skips the
            // segment; the listing is never cleared.
            if (!(has92 && has93))
            {
                text = "";
            }


            if (hex)
            {
                return listing;
            }
            return text;
        }

        /// <summary>
        /// Treats a position as inside an 0xFF code when 0xFF sits one or two bytes before it,
        /// matching the two argument bytes that follow 0xFF.
        /// </summary>
        bool ctrl(int num, byte[] theData)
        {
            if (theData[num - 1] == 0xff)
            {
                return true;
            }
            else if (theData[num - 2] == 0xff)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// True only for 1 through 8, the values getText treats as two-byte lead bytes.
        /// </summary>
        bool chkKanji(int num)
        {
            if (!(num <= 0))
            {
                if (!(num >= 9))
                {
                    return true;
                }
            }
            return false;
        }

        private void button1_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Closing as soon as the form appears ends Application.Run, so the program exits once the
        /// constructor's dump is done.
        /// </summary>
        private void Form1_Shown(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
