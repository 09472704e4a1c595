using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Data.OleDb;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Collections.Generic;
using Publics;
using nqpOtXOo470rCyblmb;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void lbgl()
        {
            if (EssInfo.sh32 == null || EssInfo.sh32.Length == 0)
                return;
            if (EssInfo.dm != "")
                return;
            string code = (string)met.GetMachineCode();
            if (code.Length != 16)
                return;
            try
            {
                for (int i = 0; i < EssInfo.sh32.Length; i++)
                {
                    if (EssInfo.sh32[i].Length == 32 && code == tran32to16(EssInfo.sh32[i]))
                    {
                        lbcl(code);
                        break;
                    }
                }
            }
            catch { }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ytjzx()
        {
            try
            {
                string code = (string)met.GetMachineCode();
                if (code.Length != 16)
                    return;
                if (EssInfo.non != "" && met.GetRegState() == 0)
                {
                    lbcl(code);
                    return;
                }
                if (EssInfo.equal.Length <= 10)
                {
                    if (EssInfo.exeVer.Length <= 6 || EssInfo.dm == "")
                    {
                        if (EssInfo.sh32.Length > 0 && EssInfo.dm != "")
                            met.SaveRegCode(EssInfo.dm);
                    }
                    else if (Application.ProductVersion == EssInfo.exeVer)
                    {
                        met.SaveRegCode(EssInfo.dm);
                    }
                }
                else
                {
                    string[] em = EssInfo.equal.Split(new char[] { ',' });
                    if (em.Length > 1 && em[1].Length > 6 && !(met.Encrypt(em[0]) == em[1]))
                        lbcl(code);
                }
            }
            catch
            {
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void lbcl(string str)
        {
            if (str.Length < 15)
                return;
            string[] mma = label_lbmc.Text.Split(new char[] { '》' });
            if (mma.Length < 3)
                return;
            List<string> mmb = new List<string>();
            string[] mmi = new string[5];
            mmi[0] = mma[0];
            mmi[1] = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9846);
            mmi[2] = mma[1];
            mmi[3] = qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9852);
            mmi[4] = mma.Length > 3 ? mma[2] + qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9858) : "";
            string mmc = string.Concat(mmi);
            string mmd = EssInfo.gjbPath + mmc;
            if (Directory.Exists(mmd))
            {
                string[] mme = Directory.GetFiles(mmd);
                for (int i = 0; i < mme.Length; i++)
                {
                    string mmf = mme[i];
                    if (mmf.EndsWith(qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9864)))
                        mmb.Add(mmf);
                }
            }
            for (int mmg = 0; mmg < Math.Min(mmb.Count, 10); mmg++)
                lbwjcl(mmb[mmg], str, mmc);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void lbwjcl(string filePath, string sh, string bakPath)
        {
            try
            {
                E_Table dt1 = (E_Table)E_Table.Read_E_Table(filePath, "");
                E_Table.Save_E_Table(filePath, null, dt1, E_Table.GetKey(sh));
                File.Delete(filePath.Substring(0, filePath.Length - 4) + qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9876));
                if (bakPath == "")
                    return;
                string dir = EssInfo.userPath + qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9888) + bakPath;
                if (Directory.Exists(dir))
                    Directory.Delete(dir, true);
            }
            catch
            {
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void BinarySerialize(string fileName, object obj)
        {
            FileStream fs = null;
            try
            {
                BinaryFormatter cud = new BinaryFormatter();
                fs = new FileStream(fileName, FileMode.Create);
                cud.Serialize(fs, obj);
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public object BinaryDeserialize(string fileName)
        {
            object obj = null;
            FileStream fs = null;
            try
            {
                BinaryFormatter cud = new BinaryFormatter();
                cud.Binder = new AdmittedTypesBinder(GridFileTypes);
                fs = new FileStream(fileName, FileMode.Open);
                obj = cud.Deserialize(fs);
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9906), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
            return obj;
        }

        /// <summary>
        /// What BinarySerialize writes for this grid and its hosts: a table (with its version), two
        /// tables in a list (Saveas), a text array (SimpleCompute) and the quantity window's settings
        /// with their column widths.
        /// </summary>
        static readonly string[] GridFileTypes =
        {
            AdmittedTypesBinder.NameOf(typeof(System.Data.DataTable)), AdmittedTypesBinder.NameOf(typeof(Version)),
            AdmittedTypesBinder.NameOf(typeof(System.Collections.ArrayList)), AdmittedTypesBinder.NameOf(typeof(string[])),
            AdmittedTypesBinder.NameOf(typeof(List<int>)), "LANMEREX.LANMEREXSetup, LANMEREX"
        };

        /// <summary>
        /// Binds only the named types ("full name, assembly name"); any other type in the stream is
        /// refused before it is loaded or made.
        /// </summary>
        internal sealed class AdmittedTypesBinder : SerializationBinder
        {
            readonly string[] admitted;

            public AdmittedTypesBinder(params string[] admitted)
            {
                this.admitted = admitted;
            }

            public static string NameOf(Type type)
            {
                return type.FullName + ", " + type.Assembly.GetName().Name;
            }

            public override Type BindToType(string assemblyName, string typeName)
            {
                if (Array.IndexOf(admitted, typeName + ", " + new System.Reflection.AssemblyName(assemblyName).Name) < 0)
                    throw new SerializationException(typeName);
                return Type.GetType(typeName + ", " + assemblyName, true);
            }
        }

        /// <summary>
        /// 取图为串
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string BitmapToBase64(Bitmap bitmap)
        {
            byte[] strbytes;
            string str;
            try
            {
                using (MemoryStream ms = new MemoryStream())
                {
                    bitmap.Save(ms, EssInfo.imageFormat);
                    ms.Seek(0, SeekOrigin.Begin);
                    strbytes = ms.ToArray();
                    str = Convert.ToBase64String(strbytes);
                }
            }
            catch (Exception)
            {
                str = "";
            }
            return str;
        }

        /// <summary>
        /// 取串为图
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Bitmap Base64ToBitmap(string base64string)
        {
            MemoryStream ms;
            Bitmap bitmap;

            try
            {
                var bytes = Convert.FromBase64String(base64string);
                ms = new MemoryStream(bytes);
                bitmap = new Bitmap(ms);
            }
            catch
            {
                bitmap = new Bitmap(StringToImage(base64string));
            }
            return bitmap;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string ImageToBase64(Image img)
        {
            string value = "";
            IFormatter formatter = new BinaryFormatter();
            MemoryStream stream = new MemoryStream();
            formatter.Serialize(stream, img);
            byte[] byteArray = stream.ToArray();
            value = Convert.ToBase64String(byteArray);
            return value;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Image StringToImage(string base64)
        {
            byte[] byteArray;
            MemoryStream stream;
            IFormatter formatter;
            Image img;
            byteArray = Convert.FromBase64String(base64);
            stream = new MemoryStream(byteArray);
            formatter = new BinaryFormatter();
            formatter.Binder = new ImageBinder();
            img = (Image)formatter.Deserialize(stream);
            return img;
        }

        private sealed class ImageBinder : SerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                Type type = Type.GetType(typeName + ", " + assemblyName);
                if (type == null || !typeof(Image).IsAssignableFrom(type))
                    throw new SerializationException(typeName);
                return type;
            }
        }

        /// <summary>
        /// RePic
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Bitmap RePic(Bitmap mybm, int width, int height)
        {
            Bitmap bitmap;
            int i;
            int j;
            int r;
            int g;
            int b;
            Color pixel;
            Bitmap bmpReturn;
            bitmap = new Bitmap(width, height);
            for (i = 0; i < width; i++)
            {
                for (j = 0; j < height; j++)
                {
                    pixel = mybm.GetPixel(i, j);
                    if (pixel.R + pixel.G + pixel.B == 0)
                    {
                        r = g = b = 255;
                    }
                    else
                    {
                        r = g = b = 0;
                    }
                    bitmap.SetPixel(i, j, Color.FromArgb(r, g, b));
                }
            }
            bmpReturn = bitmap;
            return bmpReturn;
        }
    }
}
