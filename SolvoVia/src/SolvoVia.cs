/*
 * Transforms text and files with simple reversible mappings. DeanCrypt and DeanDeCrypt apply the
 * same per-character shift, derived from the average of a key's bytes, so they give identical
 * output, and applying the mapping twice restores ordinary ASCII text. NewEncrypt and NewDecrypt
 * run those methods over a string array and store each result at the mirrored index, showing any
 * error in a message box. NewfileSec stands apart: it locks an input file, reads all of its bytes
 * and writes them to a second path, either reversed or unchanged.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace SolvoVia
{
    public class SolvoVia
    {
        public int kk;
        public byte[] TempArry;
        public byte[] InArryByte;
        public int[] GSymKey;

        public SolvoVia()
        {
            this.kk = 0;
        }

        /// <summary>
        /// The GSymKey parameter shadows the field of the same name.
        /// </summary>
        public string DeanCrypt(byte[] GSymKey, string mText)
        {
            int smText = 1;
            string temp = mText;
            try
            {
                // An empty key returns the text unchanged. A null key throws when Length is read,
                // and the catch below rethrows that exception.
                if (GSymKey.Length <= 0)
                {
                    return mText;
                }
                smText = 0;
                int index = 0;
                while (index <= GSymKey.Length - 1)
                {
                    short tempInt = Conversion.Int(GSymKey[index]);
                    smText += tempInt;
                    index++;
                }
                // Shift = Int((average key byte − 1) / 10), computed in double so the average is
                // not truncated early. Int rounds down. Example: key bytes 11 and 21 sum to 32 and
                // average 16; (16 − 1) / 10 = 1.5, so the shift is 1.
                smText = (int) Conversion.Int((((double) smText / GSymKey.Length) - 1.0) / 10.0);
                int l = Strings.Len(mText);
                int i = 1;
                while (i <= l)
                {
                    // Codes below 0x80 move up by 0x80 plus the shift, and codes above 0x80 move
                    // down by the same amount. With a shift of 1, 'A' (65) becomes 194, and 194
                    // maps back to 65. Asc and Chr convert codes above 127 through the system ANSI
                    // code page.
                    if (Strings.Asc(Strings.Mid(mText, i, 1)) < 0x80)
                    {
                        temp = Conversions.ToString(Strings.Asc(Strings.Mid(mText, i, 1)) + 0x80 + smText);
                    }
                    else if (Strings.Asc(Strings.Mid(mText, i, 1)) > 0x80)
                    {
                        temp = Conversions.ToString(Strings.Asc(Strings.Mid(mText, i, 1)) - 0x80 - smText);
                    }
                    // MidStmtStr replaces the i-th character in place with one character, so the
                    // positions stay aligned with l. A code of exactly 0x80 matches neither
                    // branch, so it reuses temp from the previous pass.
                    StringType.MidStmtStr(ref mText, i, 1, Conversions.ToString(Strings.Chr(Conversions.ToInteger(temp))));
                    i++;
                }
                return mText;
            }
            catch (Exception exception)
            {
                // The error is recorded and cleared for the VB runtime, then rethrown unchanged,
                // so callers still receive it.
                ProjectData.SetProjectError(exception);
                ProjectData.ClearProjectError();
                throw;
            }
        }

        /// <summary>
        /// Runs the same steps as DeanCrypt and so returns the same result for the same input. Here
        /// the shift is computed before the try, so key errors skip the project-error bookkeeping.
        /// </summary>
        public string DeanDeCrypt(byte[] GSymKey, string mText)
        {
            int smText = 1;
            string temp = mText;
            if (GSymKey.Length <= 0)
            {
                return mText;
            }
            smText = 0;
            int index = 0;
            while (index <= GSymKey.Length - 1)
            {
                short tempInt = Conversion.Int(GSymKey[index]);
                smText += tempInt;
                index++;
            }
            smText = (int) Conversion.Int((((double) smText / GSymKey.Length) - 1.0) / 10.0);
            try
            {
                int l = Strings.Len(mText);
                int i = 1;
                while (i <= l)
                {
                    if (Strings.Asc(Strings.Mid(mText, i, 1)) < 0x80)
                    {
                        temp = Conversions.ToString(Strings.Asc(Strings.Mid(mText, i, 1)) + 0x80 + smText);
                    }
                    else if (Strings.Asc(Strings.Mid(mText, i, 1)) > 0x80)
                    {
                        temp = Conversions.ToString(Strings.Asc(Strings.Mid(mText, i, 1)) - 0x80 - smText);
                    }
                    StringType.MidStmtStr(ref mText, i, 1, Conversions.ToString(Strings.Chr(Conversions.ToInteger(temp))));
                    i++;
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                ProjectData.ClearProjectError();
                throw;
            }
            return mText;
        }

        /// <summary>
        /// Element 0 lands in the last slot, so {"a","b","c"} yields {crypt("c"), crypt("b"),
        /// crypt("a")}. numBytesRead receives the element count.
        /// </summary>
        public void NewEncrypt(byte[] GSymKey, [Optional, DefaultParameterValue(null)] ref string[] InArray, [Optional, DefaultParameterValue(null)] ref string[] OutArray, [Optional, DefaultParameterValue(true)] bool RdOWr, [Optional, DefaultParameterValue(0)] ref int numBytesRead)
        {
            // InArray.Length is read outside the try, so a null InArray throws to the caller
            // instead of showing a message box.
            int ii = InArray.Length - 1;
            int index = 0;
            try
            {
                numBytesRead = InArray.Length;
                // CopyArray resizes OutArray to exactly the input length and keeps old contents
                // that fit, but the loop then overwrites every slot.
                OutArray = (string[]) Utils.CopyArray(OutArray, new string[numBytesRead]);
                while (index <= (numBytesRead - 1))
                {
                    OutArray[ii] = this.DeanCrypt(GSymKey, InArray[index]);
                    ii--;
                    index++;
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                // A failure inside the loop, such as a null key, is shown to the user and
                // swallowed. Slots written before the failure keep their results.
                Interaction.MsgBox(exception.ToString(), MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Mirrors NewEncrypt but calls DeanDeCrypt. Because results are stored reversed, running
        /// it on NewEncrypt's output restores the original order as well as the text.
        /// </summary>
        public void NewDecrypt(byte[] GSymKey, [Optional, DefaultParameterValue(null)] ref string[] InArray, [Optional, DefaultParameterValue(null)] ref string[] OutArray, [Optional, DefaultParameterValue(true)] bool RdOWr, [Optional, DefaultParameterValue(0)] ref int numBytesRead)
        {
            int ii = InArray.Length - 1;
            int index = 0;
            try
            {
                numBytesRead = InArray.Length;
                OutArray = (string[]) Utils.CopyArray(OutArray, new string[numBytesRead]);
                while (index <= (numBytesRead - 1))
                {
                    OutArray[ii] = this.DeanDeCrypt(GSymKey, InArray[index]);
                    ii--;
                    index++;
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Interaction.MsgBox(exception.ToString(), MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        public void NewfileSec(string path1, string path2, bool RdOWr)
        {
            // The input is opened first, with read and write shared. An existing file at path2 is
            // deleted before anything is read, so a later failure leaves no output file.
            FileStream stream = new FileStream(path1, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
            if (System.IO.File.Exists(path2))
            {
                System.IO.File.Delete(path2);
            }
            if (!System.IO.File.Exists(path1))
            {
                Interaction.MsgBox("Fatal Error from Newfile:  Specified input file does not exist." + path1, MsgBoxStyle.OkOnly, null);
                stream.Close();
                return;
            }
            try
            {
                // Locking the whole length keeps other processes from reading or writing the
                // input's bytes during the copy. If the lock fails, the method reports the error,
                // closes the stream and returns without writing.
                stream.Lock(0L, stream.Length);
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Interaction.MsgBox("Faild to Lock the file: " + path1 + "\n" + exception.ToString(), MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
                stream.Close();
                return;
            }
            try
            {
                using (stream)
                {
                    byte[] readBytes = new byte[stream.Length];
                    byte[] writeBytes = new byte[stream.Length];
                    int count = (int) stream.Length;
                    int offset = 0;
                    int remaining = count;
                    // Read may return fewer bytes than requested, so the loop continues until the
                    // buffer is full or the stream ends.
                    while (remaining > 0)
                    {
                        int n = stream.Read(readBytes, offset, remaining);
                        if (n == 0)
                        {
                            break;
                        }
                        offset += n;
                        remaining -= n;
                    }
                    count = readBytes.Length;
                    int index;
                    // When RdOWr is true, the bytes are written in reverse order, so 1,2,3 becomes
                    // 3,2,1, and reversing twice restores the file. When it is false, the bytes
                    // are copied unchanged.
                    if (RdOWr)
                    {
                        index = count - 1;
                        int i = 0;
                        while (i <= count - 1)
                        {
                            writeBytes[index] = readBytes[i];
                            index--;
                            i++;
                        }
                    }
                    else
                    {
                        index = 0;
                        int i = 0;
                        while (i <= count - 1)
                        {
                            writeBytes[index] = readBytes[i];
                            index++;
                            i++;
                        }
                    }
                    // FileMode.Create creates or truncates path2, and all count bytes are written
                    // to it.
                    using (FileStream writeStream = new FileStream(path2, FileMode.Create, FileAccess.Write))
                    {
                        writeStream.Write(writeBytes, 0, count);
                    }
                    try
                    {
                        // Unlock has to run while the stream is still open, before Close releases
                        // it.
                        stream.Unlock(0L, stream.Length);
                    }
                    catch (Exception exception)
                    {
                        ProjectData.SetProjectError(exception);
                        Interaction.MsgBox("Faild to Lock the file: " + path2 + "\n" + exception.ToString(), MsgBoxStyle.OkOnly, null);
                        ProjectData.ClearProjectError();
                    }
                    stream.Close();
                }
            }
            catch (FileNotFoundException exception)
            {
                ProjectData.SetProjectError(exception);
                // Only FileNotFoundException is caught here and printed to the console. Other IO
                // errors propagate to the caller.
                Console.WriteLine(exception.Message);
                ProjectData.ClearProjectError();
            }
        }
    }
}
