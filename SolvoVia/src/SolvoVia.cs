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

        public string DeanCrypt(byte[] GSymKey, string mText)
        {
            string str;
            int i = 0;
            int num2 = 1;
            string str2 = mText;
            try
            {
                int num3;
                if (GSymKey.Length <= 0)
                {
                    return mText;
                }
                num2 = 0;
                int index = 0;
                num3 = GSymKey.Length - 1;
                int num4 = index;
                while (num4 <= num3)
                {
                    short num = Microsoft.VisualBasic.Conversion.Int((short) GSymKey[num4]);
                    num2 += num;
                    num4++;
                }
                num2 = (int) Math.Round((double) Microsoft.VisualBasic.Conversion.Int((double) ((((((double) num2) / ((double) GSymKey.Length)) - 1.0) / 10.0))));
                int num5 = 1;
                int num6 = Strings.Len(mText);
                i = num5;
                while (i <= num6)
                {
                    if (Strings.Asc(Strings.Mid(mText, i, 1)) < 0x80)
                    {
                        str2 = Conversions.ToString((int) ((Strings.Asc(Strings.Mid(mText, i, 1)) + 0x80) + num2));
                    }
                    else if (Strings.Asc(Strings.Mid(mText, i, 1)) > 0x80)
                    {
                        str2 = Conversions.ToString((int) ((Strings.Asc(Strings.Mid(mText, i, 1)) - 0x80) - num2));
                    }
                    StringType.MidStmtStr(ref mText, i, 1, Conversions.ToString(Strings.Chr(Conversions.ToInteger(str2))));
                    i++;
                }
                str = mText;
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                ProjectData.ClearProjectError();
                throw;
            }
            return str;
        }

        public string DeanDeCrypt(byte[] GSymKey, string mText)
        {
            int i = 0;
            int num2 = 1;
            string str = mText;
            if (GSymKey.Length <= 0)
            {
                return mText;
            }
            num2 = 0;
            int index = 0;
            int num5 = GSymKey.Length - 1;
            int num6 = index;
            while (num6 <= num5)
            {
                short num = Microsoft.VisualBasic.Conversion.Int((short) GSymKey[num6]);
                num2 += num;
                num6++;
            }
            num2 = (int) Math.Round((double) Microsoft.VisualBasic.Conversion.Int((double) ((((((double) num2) / ((double) GSymKey.Length)) - 1.0) / 10.0))));
            try
            {
                int num7 = 1;
                int num8 = Strings.Len(mText);
                i = num7;
                while (i <= num8)
                {
                    if (Strings.Asc(Strings.Mid(mText, i, 1)) < 0x80)
                    {
                        str = Conversions.ToString((int) ((Strings.Asc(Strings.Mid(mText, i, 1)) + 0x80) + num2));
                    }
                    else if (Strings.Asc(Strings.Mid(mText, i, 1)) > 0x80)
                    {
                        str = Conversions.ToString((int) ((Strings.Asc(Strings.Mid(mText, i, 1)) - 0x80) - num2));
                    }
                    StringType.MidStmtStr(ref mText, i, 1, Conversions.ToString(Strings.Chr(Conversions.ToInteger(str))));
                    i++;
                }
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                ProjectData.ClearProjectError();
                throw;
            }
            return mText;
        }

        public void NewEncrypt(byte[] GSymKey, [Optional, DefaultParameterValue(null)] ref string[] InArray, [Optional, DefaultParameterValue(null)] ref string[] OutArray, [Optional, DefaultParameterValue(true)] bool RdOWr, [Optional, DefaultParameterValue(0)] ref int numBytesRead)
        {
            int num = checked(InArray.Length - 1);
            int index = 0;
            int num3 = 1;
            byte[] buffer = new byte[1];
            try
            {
                numBytesRead = InArray.Length;
                OutArray = (string[]) Utils.CopyArray(OutArray, new string[(numBytesRead - 1) + 1]);
                index = 0;
                while (index <= (numBytesRead - 1))
                {
                    buffer = (byte[]) Utils.CopyArray(buffer, new byte[index + 1]);
                    OutArray[num] = this.DeanCrypt(GSymKey, InArray[index]);
                    num += -1;
                    index++;
                }
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                Interaction.MsgBox(exception.ToString(), MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        public void NewDecrypt(byte[] GSymKey, [Optional, DefaultParameterValue(null)] ref string[] InArray, [Optional, DefaultParameterValue(null)] ref string[] OutArray, [Optional, DefaultParameterValue(true)] bool RdOWr, [Optional, DefaultParameterValue(0)] ref int numBytesRead)
        {
            int num = checked(InArray.Length - 1);
            int index = 0;
            int num3 = 1;
            byte[] buffer = new byte[1];
            try
            {
                numBytesRead = InArray.Length;
                OutArray = (string[]) Utils.CopyArray(OutArray, new string[(numBytesRead - 1) + 1]);
                index = 0;
                while (index <= (numBytesRead - 1))
                {
                    buffer = (byte[]) Utils.CopyArray(buffer, new byte[index + 1]);
                    OutArray[num] = this.DeanDeCrypt(GSymKey, InArray[index]);
                    num += -1;
                    index++;
                }
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                Interaction.MsgBox(exception.ToString(), MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        public void NewfileSec(string path1, string path2, bool RdOWr)
        {
            FileStream stream = new FileStream(path1, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
            string path = path1;
            byte[] buffer = new byte[0x401];
            byte[] buffer2 = new byte[0x401];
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
                stream.Lock(0L, stream.Length);
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                Interaction.MsgBox("Faild to Lock the file: " + path1 + "\n" + exception.ToString(), MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
                stream.Close();
                return;
            }
            try
            {
                using (FileStream stream2 = stream)
                {
                    byte[] buffer3 = new byte[((int) ((stream.Length - 1L) - 0L)) + 1];
                    byte[] array = new byte[((int) ((stream.Length - 1L) - 0L)) + 1];
                    int count = (int) stream.Length;
                    int num3 = 0;
                    int num5 = count;
                    while (num5 > 0)
                    {
                        int num4 = stream.Read(buffer3, num3, num5);
                        if (num4 == 0)
                        {
                            break;
                        }
                        num3 += num4;
                        num5 -= num4;
                    }
                    count = buffer3.Length;
                    int num8;
                    if (RdOWr)
                    {
                        num8 = checked(count - 1);
                        int num6 = 0;
                        while (num6 <= checked(count - 1))
                        {
                            array[num8] = buffer3[num6];
                            num8--;
                            num6++;
                        }
                    }
                    else
                    {
                        num8 = 0;
                        int num11 = 0;
                        while (num11 <= checked(count - 1))
                        {
                            array[num8] = Conversions.ToByte(buffer3[num11].ToString());
                            num8++;
                            num11++;
                        }
                    }
                    FileStream stream3 = new FileStream(path2, FileMode.Create, FileAccess.Write);
                    try
                    {
                        stream3.Write(array, 0, count);
                    }
                    finally
                    {
                        if (stream3 != null)
                        {
                            stream3.Dispose();
                        }
                    }
                    try
                    {
                        stream.Unlock(0L, stream.Length);
                    }
                    catch (Exception exception4)
                    {
                        ProjectData.SetProjectError(exception4);
                        Exception exception3 = exception4;
                        Interaction.MsgBox("Faild to Lock the file: " + path2 + "\n" + exception3.ToString(), MsgBoxStyle.OkOnly, null);
                        ProjectData.ClearProjectError();
                    }
                    stream.Close();
                }
            }
            catch (FileNotFoundException exception3)
            {
                ProjectData.SetProjectError(exception3);
                FileNotFoundException exception2 = exception3;
                Console.WriteLine(exception2.Message);
                ProjectData.ClearProjectError();
            }
        }
    }
}
