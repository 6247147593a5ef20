/*
 * Static helpers shared across the application: conversion between RGB and an HSB scale (hue
 * 0–239, saturation and brightness 0–240) used for drawing, bitmap changes, MD5 hashing of strings
 * and files, hardware identifiers read through WMI, and a length-prefixed TCP object protocol. The
 * protocol sends an 8-byte length, then BinaryFormatter bytes in bufferSize chunks, then waits for
 * one acknowledgement byte that TcpRevObject writes; received objects are rebuilt only as types
 * listed in NetworkTypeBinder. Chat pictures go from RTF to gzip files named by their MD5 in
 * CollectImagesFromRtf, leaving [PIC:md5] markers, and come back through TrunToPicture. The one
 * mutable shared object is the XmlDocument that XmlTryParse locks.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
using FileSend.Forms;
using FileSend.MyControls;
using System.Data;
namespace FileSend
{
    /// <summary>
    /// 共享函数，主要是一些工具类函数。该类不可实例化。不依赖于其他类
    /// </summary>
    public static class SharedFunction
    {
        /// <summary>
        /// 缓冲区，网络和磁盘操作都使用这个
        /// </summary>
        public const int bufferSize = 1000;

        /// <summary>
        /// 获取较深的颜色
        /// </summary>
        /// <param name="srcColor"></param>
        /// <param name="deep"></param>
        /// <returns></returns>
        public static Color GetDeeperColor(Color srcColor, float deep)
        {
            // Only brightness is scaled. The colour goes to the integer HSB scale, its brightness
            // is multiplied by deep, and it comes back to RGB; deep below 1 darkens, and deep
            // above 1 lightens until brightness caps at 240. For example, deep 0.5 on brightness
            // 200 rebuilds the colour at brightness 100, with integer rounding in both
            // conversions.
            int h, s, b;
            RGB2HSB(srcColor, out h, out s, out b);
            return HSB2RGBColor(h, s, (int)((float)b * deep));
        }

        /// <summary>
        /// 将HSB（强度、色调和饱和度）各个值转换为RGB颜色值。
        /// </summary>
        /// <returns></returns>
        public static Color HSB2RGBColor(int hue, int sat, int bri)
        {
            #region 修正hue
            // Out-of-range inputs are clamped rather than rejected (hue to 0–239, saturation and
            // brightness to 0–240), so callers may pass larger values such as MyTrackBar's
            // saturation of 255.
            if (hue > 239)
            {
                hue = 239;
            }
            else if (hue < 0)
            {
                hue = 0;
            }
            #endregion

            #region 修正sat
            if (sat > 240)
            {
                sat = 240;
            }
            else if (sat < 0)
            {
                sat = 0;
            }
            #endregion

            #region 修正bri
            if (bri > 240)
            {
                bri = 240;
            }
            else if (bri < 0)
            {
                bri = 0;
            }
            #endregion

            int R, G, B;
            // Each input is scaled to 0–1; hue is divided by 239, so hue 239 maps to exactly 1, a
            // full turn.
            float H = ((float)hue / 239.0f);
            float S = ((float)sat / 240.0f);
            float L = ((float)bri / 240.0f);
            float r = 0, b = 0, g = 0;
            // Zero brightness gives black, and zero saturation gives a grey at level L; neither
            // needs the hue computation.
            if (L == 0)
            {
                r = g = b = 0;
            }
            else
            {
                if (S == 0)
                {
                    r = g = b = L;
                }
                else
                {
                    float[] temp = new float[3];
                    float temp2;
                    // temp1 and temp2 are the upper and lower channel levels for this lightness
                    // and saturation. For L 0.5 and S 1, temp1 is 1 and temp2 is 0.
                    float temp1 = (L <= 0.5) ? (L * (1.0f + S)) : (L + S - (L * S));
                    temp2 = 2 * L - temp1;

                    // Red, green and blue sample the hue one third of a turn apart. A sample that
                    // falls outside 0–1 is wrapped back by one turn before the piecewise ramp
                    // below is applied.
                    temp[0] = H + 1.0f / 3.0f;
                    temp[1] = H;
                    temp[2] = H - 1.0f / 3.0f;
                    for (int i = 0; i < 3; i++)
                    {
                        if (temp[i] < 0)
                            temp[i]++;
                        if (temp[i] > 1)
                            temp[i]--;

                        // The ramp rises from temp2 to temp1 over the first sixth of a turn, stays
                        // at temp1 up to one half, falls back to temp2 by two thirds, and then
                        // stays at temp2. For hue 0 at L 0.5 and S 1: red samples 1/3 and gets 1,
                        // green samples 0 and gets 0, and blue wraps to 2/3 and gets about 0,
                        // giving pure red.
                        if (6 * temp[i] < 1)
                            temp[i] = temp2 + (temp1 - temp2) * temp[i] * 6;
                        else
                        {
                            if (2 * temp[i] < 1)
                                temp[i] = temp1;
                            else
                            {
                                if (3 * temp[i] < 2)
                                    temp[i] = (temp2 + (temp1 - temp2) * ((2.0f / 3.0f) - temp[i]) * 6);
                                else
                                    temp[i] = temp2;
                            }
                        }
                    }
                    r = temp[0];
                    g = temp[1];
                    b = temp[2];
                }
            }

            //为各色素赋值
            r *= 255.0f;
            g *= 255.0f;
            b *= 255.0f;
            #region 确保各值都在255以内
            // After scaling to 0–255, a channel below 1 becomes 0 and one above 255 becomes 255;
            // the + 0.5 below then rounds to the nearest integer.
            if (r < 1)
            {
                r = 0.0f;
            }
            else
            {
                if (r > 255)
                {
                    r = 255.0f;
                }
            }

            if (g < 1)
            {
                g = 0.0f;
            }
            else
            {
                if (g > 255)
                {
                    g = 255.0f;
                }
            }

            if (b < 1)
            {
                b = 0.0f;
            }
            else
            {
                if (b > 255)
                {
                    b = 255.0f;
                }
            }
            #endregion
            R = (int)(r + 0.5);
            G = (int)(g + 0.5);
            B = (int)(b + 0.5);

            return Color.FromArgb(R, G, B);
        }

        /// <summary>
        /// 将RGB颜色值各个值转换为HSB（强度、色调和饱和度）。
        /// </summary>
        /// <returns></returns>
        public static void RGB2HSB(Color cor, out int hue, out int sat, out int bri)
        {
            // Only R, G and B are used and alpha is dropped, so colours rebuilt from this result,
            // as in GetDeeperColor, are opaque.
            RGB2HSB(cor.R, cor.G, cor.B, out hue, out sat, out bri);
        }

        /// <summary>
        /// 将RGB颜色值各个值转换为HSB（强度、色调和饱和度）。
        /// </summary>
        /// <returns></returns>
        public static void RGB2HSB(int r, int g, int b, out float hue, out float sat, out float bri)
        {
            //最小的颜色值
            int minColor = Math.Min(r, Math.Min(g, b));
            //最大的颜色值
            int maxColor = Math.Max(r, Math.Max(g, b));
            /*第一个公式*/
            bri = ((float)(maxColor + minColor)) / 510.0f;
            /*先计算饱和度*/
            if (maxColor == minColor)
            {
                // Brightness here is HSL lightness, (max + min) / 510 in 0–1. Equal maximum and
                // minimum channels mean a grey, so saturation is 0 and, below, hue is 0.
                sat = 0;
            }
            else
            {
                int temp = (maxColor + minColor);
                // The channel spread is divided by max + min when lightness is at most one half,
                // and by 510 - (max + min) above that. For (255, 0, 0) the sum is 255, so
                // saturation is 255 / 255 = 1.
                if (temp > 255)
                {
                    temp = 510 - temp;
                }
                sat = (float)(maxColor - minColor) / (float)(temp);
            }

            /*计算色调*/
            if (maxColor == minColor)
            {
                hue = 0f;
                return;
            }

            // Each delta measures how far its channel lies below the maximum, in units of the
            // spread, so the maximum channel gets 0 and the minimum channel gets 1.
            float delta = (maxColor - minColor);
            float rDelta = (maxColor - r) / delta;
            float gDelta = (maxColor - g) / delta;
            float bDelta = (maxColor - b) / delta;
            hue = 0f;
            // The three checks are not exclusive: when channels tie for the maximum, the later
            // branch wins, so blue overrides green and green overrides red. Pure red gives 60 * (6
            // + 1 - 1) = 360, which stays 360 here because only values above 360 are reduced; the
            // integer overload then caps it at 239.
            if (r == maxColor)
            {
                hue = 60.0f * (6 + bDelta - gDelta);
            }
            if (g == maxColor)
            {
                hue = 60.0f * (2 + rDelta - bDelta);
            }
            if (b == maxColor)
            {
                hue = 60.0f * (4 + gDelta - rDelta);
            }

            if (hue > 360)
            {
                hue -= 360;
            }
        }

        /// <summary>
        /// 将RGB颜色值各个值转换为HSB（强度、色调和饱和度）。
        /// </summary>
        /// <returns></returns>
        public static void RGB2HSB(int r, int g, int b, out int hue, out int sat, out int bri)
        {
            float fhue, fsat, fbri;
            RGB2HSB(r, g, b, out fhue, out fsat, out fbri);
            // Rescales to the integer scale that HSB2RGBColor expects: hue 0–360 onto 0–240, and
            // saturation and lightness 0–1 onto 0–241, then caps them at 239, 240 and 240. White
            // has lightness 1, which gives 241.5, truncated to 241 and capped to 240.
            hue = (int)((fhue / 360.0f * 240.0f) + 0.5);
            sat = (int)(fsat * 241.0f + 0.5);
            bri = (int)(fbri * 241.0f + 0.5);

            if (hue > 239)
            {
                hue = 239;
            }

            if (sat > 240)
            {
                sat = 240;
            }

            if (bri > 240)
            {
                bri = 240;
            }
        }
        /// <summary>
        /// 获取一幅Alpha图像
        /// </summary>
        /// <param name="srcImage"></param>
        /// <param name="Alpha"></param>
        /// <returns></returns>
        public static Bitmap GetAlphaImage(Image srcImage, int Alpha)
        {
            try
            {
                // The argument is cast, not converted, so an Image that is not a Bitmap returns
                // null through the catch, like any other failure.
                Bitmap srcBmp = (Bitmap)srcImage;
                Bitmap desBmp = new Bitmap(srcBmp.Width, srcBmp.Height);

                for (int x = 0; x <= srcBmp.Width - 1; x++)
                {
                    for (int y = 0; y <= srcBmp.Height - 1; y++)
                    {
                        Color vColor = srcBmp.GetPixel(x, y);
                        // The existing alpha is scaled by Alpha / 255 and RGB is kept: a pixel
                        // with alpha 255 and Alpha 128 gets alpha 128. An Alpha above 255 can push
                        // the result past 255, so FromArgb throws and the method returns null.
                        vColor = Color.FromArgb((Alpha * vColor.A) / 255, vColor);

                        desBmp.SetPixel(x, y, vColor);
                    }
                }
                return desBmp;
            }
            catch
            {
                return null;
            }
        }
        /// <summary>
        /// 获取一幅黑白图像
        /// </summary>
        /// <param name="srcImage"></param>
        /// <returns></returns>
        public static Image GetBlackImage(Image srcImage)
        {
            try
            {
                Bitmap srcBmp = (Bitmap)srcImage;
                Bitmap desBmp = new Bitmap(srcBmp.Width, srcBmp.Height);
                for (int x = 0; x <= srcBmp.Width - 1; x++)
                {
                    for (int y = 0; y <= srcBmp.Height - 1; y++)
                    {
                        Color vColor = srcBmp.GetPixel(x, y);
                        int vR = vColor.R;
                        int vG = vColor.G;
                        int vB = vColor.B;
                        int vA = vColor.A;
                        // The grey level is the plain integer average of R, G and B, and alpha is
                        // kept, so (255, 0, 0) becomes (85, 85, 85). Non-Bitmap input and other
                        // failures return null.
                        vR = (vR + vG + vB) / 3;
                        vColor = Color.FromArgb(vA, vR, vR, vR);
                        desBmp.SetPixel(x, y, vColor);
                    }
                }
                return desBmp;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// 调整图片大小为所需大小
        /// </summary>
        /// <param name="srcImage"></param>
        /// <returns></returns>
        public static Image GetFixImage(Image srcImage)
        {
            if (srcImage == null)
            {
                return null;
            }

            // An image that is already 150×150 is returned as the same instance; any other size is
            // scaled into a new Bitmap. Callers therefore cannot count on getting a fresh copy.
            if (srcImage.Width != 150 || srcImage.Height != 150)
            {
                srcImage = new Bitmap(srcImage, 150, 150);
            }
            return srcImage;
        }

        /// <summary>
        /// 获取图片的哈希值（非标准）
        /// </summary>
        /// <param name="srcImage"></param>
        /// <returns></returns>
        public static string GetImageHash(Image srcImage)
        {
            if (srcImage == null)
            {
                return "null";
            }
            // The result is the byte length of the PNG encoding, not a digest, so two images whose
            // encodings have the same length compare equal. A null image gives the text "null".
            MemoryStream imgMS = new MemoryStream();
            srcImage.Save(imgMS, System.Drawing.Imaging.ImageFormat.Png);
            return imgMS.Length.ToString();
        }

        /// <summary>
        /// 获取资源图片
        /// </summary>
        /// <param name="bmpName"></param>
        /// <returns></returns>
        public static Bitmap GetBitmapResource(string bmpName)
        {
            // The resource is copied into a new Bitmap that the caller owns. An unknown name leads
            // to an exception here, because GetObject's result is used directly.
            Bitmap resourcBmp = (Bitmap)GetObjectResource(bmpName);
            return new Bitmap(resourcBmp, resourcBmp.Size);
        }

        /// <summary>
        /// 获取资源对象
        /// </summary>
        /// <param name="objName"></param>
        /// <returns></returns>
        public static object GetObjectResource(string objName)
        {
            // GetCallingAssembly means the resource set FileSend.Properties.Resources is looked up
            // in the assembly of the calling method. A new ResourceManager is built on every call.
            Assembly vc = Assembly.GetCallingAssembly();
            System.Resources.ResourceManager rm = new
            System.Resources.ResourceManager("FileSend.Properties.Resources", vc);
            return rm.GetObject(objName);
        }

        /// <summary>
        /// 设置圆角矩形。
        /// </summary>
        /// <param name="nLeftRect">第一个点的 x 坐标。</param>
        /// <param name="nTopRect">第一个点的 y 坐标。</param>
        /// <param name="nRightRect">第二个点的 x 坐标。</param>
        /// <param name="nBottomRect">第二个点的 y 坐标。</param>
        /// <param name="nWidthEllipse">定义圆角的椭圆的宽度。</param>
        /// <param name="nHeightEllipse">定义圆角的椭圆的高度。</param>
        /// <returns>返回设置好的矩形</returns>
        public static Region CreateRoundRectRgn(int nLeftRect, int nTopRect, int
            nRightRect, int nBottomRect, int nWidthEllipse, int nHeightEllipse)
        {
            // Adds four quarter arcs, one per corner, clockwise from the top left; consecutive
            // arcs are joined by straight lines, and CloseAllFigures adds the closing left edge.
            // The right and bottom arc boxes sit one pixel inside the given edges: for (0, 0, 100,
            // 50, 10, 10), the top-right box starts at x = 89 and the bottom boxes at y = 39.
            System.Drawing.Drawing2D.GraphicsPath GraphicPath = new
                System.Drawing.Drawing2D.GraphicsPath();

            //左上角
            GraphicPath.AddArc(new Rectangle(nLeftRect, nTopRect, nWidthEllipse,
                nHeightEllipse), 180, 90);

            GraphicPath.AddArc(new Rectangle(nRightRect - nWidthEllipse - 1,
                nTopRect, nWidthEllipse, nHeightEllipse), -90, 90);

            GraphicPath.AddArc(new Rectangle(nRightRect - nWidthEllipse - 1,
                nBottomRect - nHeightEllipse - 1, nWidthEllipse, nHeightEllipse),
                0, 90);

            GraphicPath.AddArc(new Rectangle(nLeftRect, nBottomRect -
                nHeightEllipse - 1, nWidthEllipse, nHeightEllipse), 90, 90);

            //闭合曲线
            GraphicPath.CloseAllFigures();

            return new Region(GraphicPath);
        }

        /// <summary>
        /// 获取默认用户头像,可能会返回null值
        /// </summary>
        public static Bitmap GetDefaultUserHead()
        {
            try
            {
                Bitmap myHead = null;
                // The picture is looked for in Microsoft\User Account Pictures under the common
                // application data folder. On OS version 6.0 or later the file is user.bmp; on
                // earlier versions it is named after the current user. A missing file, or any
                // failure, gives null.
                string filePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Microsoft\\User Account Pictures", string.Format("{0}.bmp", (Environment.OSVersion.Version >= new Version(6, 0, 0, 0)) ? "user" : Environment.UserName));
                if (File.Exists(filePath))
                {
                    myHead = (Bitmap)Image.FromFile(filePath);
                }
                return myHead;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// 根据指定的颜色更改图片色调
        /// </summary>
        public static Bitmap ChangeImageToColorImage(Bitmap srcBmp, Color desColor)
        {
            // With the default addLight of 50, the divisor in the overload below is 178.
            return ChangeImageToColorImage(srcBmp, desColor, 50);
        }

        /// <summary>
        /// 根据指定的颜色更改图片色调
        /// </summary>
        public static Bitmap ChangeImageToColorImage(Bitmap srcBmp, Color desColor, int addLight)
        {
            // The method works on a copy, so srcBmp is left unchanged.
            Bitmap writeableBmp = new Bitmap(srcBmp);
            for (int y = 0; y <= writeableBmp.Height - 1; y++)
            {
                for (int x = 0; x <= writeableBmp.Width - 1; x++)
                {
                    Color pixel = writeableBmp.GetPixel(x, y);
                    // Each output channel is driven only by the source pixel's blue value, scaled
                    // by the target colour's channel over 128 + addLight and capped at 255. With
                    // addLight 50, target red 200 and source blue 178, red becomes 200 * 178 / 178
                    // = 200. Alpha is kept.
                    int r = (Convert.ToInt32(desColor.R) * Convert.ToInt32(pixel.B)) / (128 + addLight);
                    int g = (Convert.ToInt32(desColor.G) * Convert.ToInt32(pixel.B)) / (128 + addLight);
                    int b = (Convert.ToInt32(desColor.B) * Convert.ToInt32(pixel.B)) / (128 + addLight);
                    if (r > 255)
                    {
                        r = 255;
                    }
                    if (g > 255)
                    {
                        g = 255;
                    }
                    if (b > 255)
                    {
                        b = 255;
                    }
                    pixel = Color.FromArgb(pixel.A, r, g, b);
                    writeableBmp.SetPixel(x, y, pixel);
                }
            }
            return writeableBmp;
        }

        /// <summary>
        /// 获取字符串的哈希值
        /// </summary>
        /// <param name="srcString"></param>
        /// <returns></returns>
        public static string GetStringMD5(string srcString)
        {
            System.Security.Cryptography.MD5CryptoServiceProvider MD5 = new System.Security.Cryptography.MD5CryptoServiceProvider();
            // The string's bytes come from Encoding.Default, so the result depends on the
            // platform's default encoding. The hash is 32 uppercase hex characters with the dashes
            // removed, the form that CollectImagesFromText expects inside a [PIC:] marker.
            return BitConverter.ToString(MD5.ComputeHash(Encoding.Default.GetBytes(srcString))).Replace("-", "");
        }

        /// <summary>
        /// 获取文件的哈希值
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public static string GetFileMD5(string fileName)
        {
            string rString = "";
            // A missing file returns the empty string. Unlike the two-argument overload, errors
            // while opening or reading an existing file reach the caller.
            if (!File.Exists(fileName))
            {
                return string.Empty;
            }

            FileStream dFile = new FileStream(fileName, FileMode.Open, FileAccess.Read);
            System.Security.Cryptography.MD5CryptoServiceProvider dHash = new System.Security.Cryptography.MD5CryptoServiceProvider();
            byte[] dHashValue = dHash.ComputeHash(dFile);
            dFile.Close();
            rString = BitConverter.ToString(dHashValue).Replace("-", "");
            return rString;
        }

        /// <summary>
        /// 获取指定长度的文件的哈希值
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="length"></param>
        /// <returns></returns>
        public static string GetFileMD5(string fileName, long length)
        {
            string rString = "";
            try
            {
                if (!File.Exists(fileName))
                {
                    return string.Empty;
                }
                // Only the first length bytes are hashed, and the file is opened with
                // FileShare.Read. A file shorter than length hashes the bytes it has. Any
                // exception is swallowed and returns the empty string, the same result as a
                // missing file.
                FileStream dFile = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                FileSend.Security.MyMD5 dHash = new FileSend.Security.MyMD5();
                byte[] dHashValue = dHash.ComputeHash(dFile, 0, length);
                dFile.Close();
                rString = BitConverter.ToString(dHashValue).Replace("-", "");
            }
            catch (Exception)
            {
            }
            return rString;
        }

        /// <summary>
        /// 使用MD5算法，计算有著唯一性的可惟一标示计算机的ID
        /// </summary>
        /// <returns></returns>
        public static string GetHardwareID()
        {
            try
            {
                // The ID is the first 8 bytes of the MD5 of the joined MAC addresses, so 16 hex
                // characters. If the WMI query or the hash throws, the first address from
                // Dns.GetHostAddresses is returned instead, so the result's format depends on
                // which path ran.
                string ID = GetMacAddresses();
                using (System.Security.Cryptography.MD5CryptoServiceProvider MD5 = new System.Security.Cryptography.MD5CryptoServiceProvider())
                {
                    ID = BitConverter.ToString(MD5.ComputeHash(Encoding.Default.GetBytes(ID)), 0, 8).Replace("-", "");
                    return ID;
                }
            }
            catch
            {
                return Dns.GetHostAddresses("")[0].ToString();
            }
        }

        /// <summary>
        /// 获取CPUID，不一定可靠
        /// </summary>
        /// <returns>cpuID</returns>
        public static string GetCpuID()
        {
            string cpuInfo = string.Empty;
            System.Management.ManagementClass cpuID = new System.Management.ManagementClass("Win32_Processor");
            System.Management.ManagementObjectCollection cpuCol = cpuID.GetInstances();
            // Only the first processor instance is read; with no instances the result stays empty.
            foreach (System.Management.ManagementObject mo in cpuCol)
            {
                cpuInfo = (String)mo.Properties["ProcessorID"].Value;
                break;
            }
            return cpuInfo;
        }

        /// <summary>
        /// 获取硬盘ID，不一定可靠
        /// </summary>
        /// <returns>硬盘ID</returns>
        public static string GetHardDiskID()
        {
            string diskInfo = string.Empty;
            System.Management.ManagementClass diskClass = new System.Management.ManagementClass("Win32_DiskDrive");
            System.Management.ManagementObjectCollection diskCol = diskClass.GetInstances();
            // Takes the Signature of the first drive whose signature is not "0". If every drive
            // reports 0, the last value read is returned; with no drives, the empty string is
            // returned.
            foreach (System.Management.ManagementObject mo in diskCol)
            {
                diskInfo = mo.Properties["Signature"].Value.ToString();
                if (diskInfo != "0")
                {
                    break;
                }
            }
            return diskInfo;
        }

        /// <summary>
        /// 获取MAC地址，不一定可靠
        /// </summary>
        /// <returns>网卡物理地址</returns>
        public static string GetMacAddresses()
        {
            string mac = string.Empty;
            System.Management.ManagementClass adapter = new System.Management.ManagementClass("WIN32_NetworkAdapterConfiguration");
            System.Management.ManagementObjectCollection adapterCol = adapter.GetInstances();
            // The MAC addresses of all IP-enabled adapters are joined in enumeration order with
            // colons removed. Adding or removing an adapter, or a change in that order, therefore
            // changes the result and GetHardwareID.
            foreach (System.Management.ManagementObject mo in adapterCol)
            {
                if ((bool)mo["IPEnabled"] == true)
                {
                    mac += mo["MacAddress"].ToString().Replace(":", "");
                }
            }
            return mac;
        }

        /// <summary>
        /// 随机获取一个端口，端口范围1024到65535
        /// </summary>
        /// <returns></returns>
        public static int GetRandomPort()
        {
            // Random.Next excludes its upper bound, so the port is between 1024 and 65534
            // inclusive. Nothing here checks that the port is free.
            Random dRand = new Random();
            return dRand.Next(1024, 65535);
        }

        /// <summary>
        /// 判断指定IP，是否是本机的IP，是则返回true，否则返回false
        /// </summary>
        /// <param name="remoteIP"></param>
        public static bool IsSelfIP(IPAddress remoteIP)
        {
            // Array.IndexOf compares with IPAddress.Equals, so addresses match by value. An
            // address counts as local only if it appears in the looked-up host entry's address
            // list.
            IPAddress[] myIPs = Dns.GetHostEntry("").AddressList;
            int p = System.Array.IndexOf(myIPs, remoteIP);
            if (p >= 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 判断当前是否运行在虚拟机上，是则返回True
        /// </summary>
        public static bool IsVMRun()
        {
            // The only test is whether a directory named v2.0.50727 exists relative to the current
            // working directory, so the answer depends on where the process was started.
            if (Directory.Exists("v2.0.50727"))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 异步式发送对象
        /// </summary>
        /// <param name="obj">发送的对象</param>
        /// <param name="remoteEP">对方终结点</param>
        public static void TcpThreadSendObj(object obj, IPEndPoint remoteEP)
        {
            // The send runs on a new thread, which is a foreground thread by default, so an
            // unfinished send keeps the process running. TcpSendObject's boolean result is
            // discarded.
            Thread srcThread = new Thread(new ParameterizedThreadStart(TcpThreadSendObjThread));
            srcThread.Start(new object[] { obj, remoteEP });
        }

        /// <summary>
        /// 异步式发送对象
        /// </summary>
        /// <param name="objParam">对象数组。第0项是发送的对象，第1项是对方地址</param>
        private static void TcpThreadSendObjThread(object objParam)
        {
            // The object array from TcpThreadSendObj is unpacked by position: index 0 is the
            // payload and index 1 the endpoint, so both sides must keep that order.
            object[] param = (object[])objParam;
            IPEndPoint remoteEP = (IPEndPoint)param[1];
            TcpSendObject(param[0], remoteEP);
        }

        /// <summary>
        /// 发送信息
        /// </summary>
        /// <param name="remoteEP">远程对象</param>
        /// <param name="msg">消息内容</param>
        public static void TcpSendString(IPEndPoint remoteEP, string msg)
        {
            // The string travels as a BinaryFormatter object like any other payload, so the
            // receiver reads it with TcpRevString or TcpRevObject. The success flag is discarded.
            TcpSendObject(msg, remoteEP);
        }

        /// <summary>
        /// 发送文件发送控制命令
        /// </summary>
        /// <param name="ipEP">通讯远端</param>
        /// <param name="cmds">命令数组。支持任意数量的数据</param>
        public static void SendFileSendControlCmd(IPEndPoint ipEP, string[] cmds)
        {
            // One connection carries all the commands, each sent as its own framed object in array
            // order; each waits for its acknowledgement byte before the next is sent. The
            // acknowledgement results are not checked, and a connect failure throws to the caller.
            TcpClient clienttc = new TcpClient();
            clienttc.Connect(ipEP);
            NetworkStream ns = clienttc.GetStream();
            for (int i = 0; i <= cmds.Length - 1; i++)
            {
                TcpSendObject(cmds[i], ns);
            }
            ns.Close();
        }

        /// <summary>
        /// 发送tcp对象
        /// </summary>
        /// <param name="obj">发送的对象</param>
        /// <param name="remoteEP">对方终结点</param>
        public static bool TcpSendObject(object obj, IPEndPoint remoteEP)
        {
            // A send timeout of 0 means writes wait without limit.
            return TcpSendObject(obj, remoteEP, 0);
        }

        /// <summary>
        /// 发送tcp对象
        /// </summary>
        /// <param name="obj">发送的对象</param>
        /// <param name="remoteEP">对方终结点</param>
        public static bool TcpSendObject(object obj, IPEndPoint remoteEP, int sendTimeOut)
        {
            // Connects, applies the timeout, and hands framing to the stream overload. A failure
            // to connect returns false. The client is closed in every case after the
            // acknowledgement has been read, so each object uses its own connection.
            TcpClient sendClient = new TcpClient();
            try
            {
                sendClient.Connect(remoteEP);
                // SendTimeout applies only to writes; the wait for the acknowledgement byte is not
                // limited here.
                sendClient.SendTimeout = sendTimeOut;
                NetworkStream SendStream = sendClient.GetStream();
                return TcpSendObject(obj, SendStream);
            }
            catch
            {
                return false;
            }
            finally
            {
                sendClient.Close();
            }
        }

        /// <summary>
        /// 发送对象
        /// </summary>
        /// <param name="obj"></param>
        /// <param name="sendStream"></param>
        public static bool TcpSendObject(object obj, NetworkStream sendStream)
        {
            try
            {
                int iByteRecv;
                // ToStream returns null for an object it cannot serialize; the exception that
                // follows is caught below and returns false.
                MemoryStream sendMS = ToStream(obj);
                sendMS.Position = 0;
                // The frame begins with the BitConverter form of the payload length as a long (8
                // bytes), which TcpRevObject reads first.
                byte[] sendSizeBytes = BitConverter.GetBytes(sendMS.Length);
                sendStream.Write(sendSizeBytes, 0, sendSizeBytes.Length);
                byte[] sendDataBytes = new byte[bufferSize];
                // Copies in bufferSize chunks until a read comes back short. A payload that is an
                // exact multiple of 1000 bytes ends with one extra zero-length read and write:
                // 2000 bytes take three passes.
                do
                {
                    iByteRecv = sendMS.Read(sendDataBytes, 0, bufferSize);
                    sendStream.Write(sendDataBytes, 0, iByteRecv);
                }
                while (iByteRecv == bufferSize);
                // Blocks until the receiver answers. 1 means the receiver collected the full
                // length; 0, or -1 for a closed connection, means failure.
                iByteRecv = sendStream.ReadByte();
                if (iByteRecv == 1)
                {
                    return true;
                }
                return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// 接收字符串
        /// </summary>
        /// <param name="revStream"></param>
        public static string TcpRevString(NetworkStream revStream)
        {
            // The payload is returned only if it deserializes to a string. Any other object, an
            // oversized frame, or a failure gives null, and TcpRevObject has already answered the
            // sender by then.
            object rtnObj = TcpRevObject(revStream);
            if (rtnObj == null)
            {
                return null;
            }

            if (rtnObj is string)
            {
                return (string)rtnObj;
            }
            return null;
        }

        /// <summary>
        /// 接收对象信息
        /// </summary>
        /// <param name="revStream"></param>
        public static object TcpRevObject(NetworkStream revStream)
        {
            object rtnObj = null;
            try
            {
                MemoryStream revOs = new MemoryStream();
                byte[] revLenBytes = new byte[8];
                // These 8 bytes are the length that TcpSendObject writes ahead of the payload.
                revStream.Read(revLenBytes, 0, revLenBytes.Length);
                long revLength = BitConverter.ToInt64(revLenBytes, 0);

                // Lengths above 10 MB (10 * 1024 * 1024 = 10485760 bytes) close the stream with no
                // acknowledgement, so the sender's ReadByte sees the closed connection and reports
                // false.
                if (revLength > (10 * 1024 * 1024))//超过10M的数据包丢弃掉
                {
                    revStream.Close();
                    return null;
                }

                byte[] dataBytes = new byte[bufferSize];
                int iByteRecv;
                // Reads until at least revLength bytes have been collected. A zero-byte read means
                // the peer closed early; it is turned into an IOException so that the catch sends
                // 0.
                do
                {
                    iByteRecv = revStream.Read(dataBytes, 0, bufferSize);
                    if (iByteRecv == 0)
                    {
                        throw new IOException("连接断开");
                    }
                    revOs.Write(dataBytes, 0, iByteRecv);
                }
                while (revOs.Length < revLength);
                // The 1 acknowledges that all bytes arrived and is written before decoding. A
                // payload that NetworkTypeBinder rejects therefore still reports success to the
                // sender but yields null here.
                revStream.WriteByte(1);
                rtnObj = ToObject(revOs);
            }
            catch
            {
                // Sending 0 is tried even on a broken connection, and errors from that write are
                // ignored.
                try
                {
                    revStream.WriteByte(0);
                }
                catch
                {
                }
                rtnObj = null;
            }
            return rtnObj;
        }

        /// <summary>
        /// 通用发送文件
        /// </summary>
        public static void CommonSendFile(string newFileName, NetworkStream SendStream)
        {
            int iByteSends;
            byte[] dataBytes = new byte[bufferSize];
            // The file is opened with a 1 MB buffer (1024 << 10 = 1048576) and read sharing. A
            // failure to open throws to the caller before anything is sent.
            FileStream fileStream = new FileStream(newFileName, FileMode.Open, FileAccess.Read, FileShare.Read, 1024 << 10);
            try
            {
                // Uses the framing that CommonRevFile expects: an 8-byte length, then the raw
                // bytes, with no acknowledgement. An empty file sends only the length.
                byte[] fileSize = BitConverter.GetBytes(fileStream.Length);
                SendStream.Write(fileSize, 0, fileSize.Length);
                if (fileStream.Length != 0)
                {
                    do
                    {
                        iByteSends = fileStream.Read(dataBytes, 0, bufferSize);
                        SendStream.Write(dataBytes, 0, iByteSends);
                    }
                    while (iByteSends == bufferSize);
                }
            }
            catch
            {
            }
            // The file is closed after the try, whether or not sending failed. Send errors are
            // swallowed, so the caller gets no signal of them.
            fileStream.Close();
        }

        /// <summary>
        /// 通用接收文件
        /// </summary>
        /// <returns></returns>
        public static bool CommonRevFile(string newFileName, NetworkStream reciveStream)
        {
            FileStream dFile = null;
            long revFileSize = 0;

            byte[] revLengthSize = new byte[8];
            // The 8-byte length header from CommonSendFile is read before any local work, so the
            // target folder is created even if the transfer later fails.
            reciveStream.Read(revLengthSize, 0, revLengthSize.Length);
            revFileSize = BitConverter.ToInt64(revLengthSize, 0);

            // Folder errors reach the caller as exceptions, raised before the temporary file
            // exists.
            if (!CreateMultiFolder(Path.GetDirectoryName(newFileName)))
            {
                throw new DirectoryNotFoundException("创建多级目录失败！");
            }

            // Data goes to a system temporary file first and replaces newFileName only after the
            // full length has arrived, so a broken transfer leaves no partial file at the
            // destination.
            string tempFile = Path.GetTempFileName();

            dFile = new FileStream(tempFile, FileMode.Create, FileAccess.Write, FileShare.Write);

            try
            {
                byte[] readFileBytes = new Byte[bufferSize];
                int iBytesRead = 0;
                // A read that waits longer than 10 seconds throws, which ends in the catch and
                // returns false.
                reciveStream.ReadTimeout = 10000;//超时10秒
                if (revFileSize != 0)
                {
                    do
                    {
                        //这里判断未完成正式接受的数据的大小，如果小于一个缓冲区 则分配以小的数据块，这样能够保证正常接受

                        if ((revFileSize - dFile.Position) < bufferSize)
                        {
                            // The last chunk is limited to the bytes still expected, so nothing
                            // after this file's data is taken from the stream. With revFileSize
                            // 2500, the reads ask for 1000, 1000 and then 500.
                            iBytesRead = reciveStream.Read(readFileBytes, 0, Convert.ToInt32(revFileSize - dFile.Position));
                        }
                        else
                        {
                            iBytesRead = reciveStream.Read(readFileBytes, 0, readFileBytes.Length);
                        }
                        if (iBytesRead == 0)
                        {
                            throw new IOException("连接断开");
                        }

                        dFile.Write(readFileBytes, 0, iBytesRead);
                    }
                    while (dFile.Position < revFileSize);
                }
                dFile.Flush();
                dFile.Close();

                //存在就删掉重新创建。不存在则创建
                if (File.Exists(newFileName))
                {
                    // The attributes are reset first because File.Delete fails on a read-only
                    // file.
                    File.SetAttributes(newFileName, FileAttributes.Normal);
                    File.Delete(newFileName);
                }
                File.Move(tempFile, newFileName);

                return true;
            }
            catch
            {
                // On failure, the temporary file is closed and deleted and false is returned;
                // exceptions thrown before the try still reach the caller.
                if (File.Exists(tempFile))
                {
                    if (dFile != null)
                    {
                        dFile.Close();
                    }
                    File.Delete(tempFile);
                }
                return false;
            }
        }

        /// <summary>
        /// 判断字节流是否是XML格式
        /// </summary>
        /// <param name="bytes"></param>
        /// <returns></returns>
        public static bool IsBytesXML(byte[] bytes)
        {
            // Only checks that the array starts with the ASCII text <?xml. A document without a
            // declaration, or one with a byte-order mark in front, is reported as not XML, and an
            // array shorter than five bytes throws inside and returns false.
            try
            {
                //判断是否是XML格式
                if ((bytes[0] != '<')
                    || (bytes[1] != '?')
                    || (bytes[2] != 'x')
                    || (bytes[3] != 'm')
                    || (bytes[4] != 'l'))
                {
                    return false;
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Shared by every XmlTryParse call and used only inside lock (xd), so parses from
        /// different threads run one at a time.
        /// </summary>
        private static XmlDocument xd = new XmlDocument();

        /// <summary>
        /// 尝试解析XML字符串
        /// </summary>
        /// <param name="str">XML格式的字符串</param>
        /// <param name="objType">要解析为的类型</param>
        /// <param name="IsCheckTypeName">是否检测类型名</param>
        /// <param name="rtnObj">成功解析后的类型</param>
        /// <returns>是否解析成功</returns>
        public static bool XmlTryParse(string str, Type objType, bool IsCheckTypeName, out object rtnObj)
        {
            // The text is encoded with Encoding.Default before the byte overload applies its <?xml
            // prefix test.
            return XmlTryParse(Encoding.Default.GetBytes(str), objType, IsCheckTypeName, out rtnObj);
        }

        /// <summary>
        /// 尝试解析XML字节流
        /// </summary>
        /// <param name="bytes"></param>
        /// <param name="objType"></param>
        /// <param name="IsCheckTypeName"></param>
        /// <param name="rtnObj"></param>
        /// <returns></returns>
        public static bool XmlTryParse(byte[] bytes, Type objType, bool IsCheckTypeName, out object rtnObj)
        {
            try
            {
                //判断是否是XML格式
                if ((bytes[0] != '<')
                    || (bytes[1] != '?')
                    || (bytes[2] != 'x')
                    || (bytes[3] != 'm')
                    || (bytes[4] != 'l'))
                {
                    rtnObj = null;
                    return false;
                }

                string strMsg = null;
                lock (xd)
                {
                    // The document is loaded here only to read its root element name. With
                    // IsCheckTypeName set, the root must equal objType.Name ignoring case; for
                    // example, XmlSerializer writes a SelfIPInfo with the root SelfIPInfo.
                    strMsg = Encoding.Default.GetString(bytes);
                    xd.XmlResolver = null;
                    xd.LoadXml(strMsg);

                    if (IsCheckTypeName)
                    {
                        if (objType.Name.ToUpper() != xd.DocumentElement.Name.ToUpper())
                        {
                            rtnObj = null;
                            return false;
                        }
                    }

                    // Deserialization reads the original bytes again through an XmlReader with DTD
                    // processing prohibited and no resolver. A new XmlSerializer is built on every
                    // call.
                    XmlSerializer serializer = new XmlSerializer(objType);
                    MemoryStream ms = new MemoryStream(bytes);
                    XmlReaderSettings readerSettings = new XmlReaderSettings();
                    readerSettings.DtdProcessing = DtdProcessing.Prohibit;
                    readerSettings.XmlResolver = null;
                    rtnObj = serializer.Deserialize(XmlReader.Create(ms, readerSettings));
                }

                // A document that deserializes to null counts as failure. Every exception, from a
                // short array to a type mismatch, sets rtnObj to null and returns false.
                if (rtnObj == null)
                {
                    return false;
                }

                return true;
            }
            catch
            {
                rtnObj = null;
                return false;
            }
        }

        /// <summary>
        /// 将Object的对象*以XML的格式*存储到磁盘文件中
        /// </summary>
        /// <param name="obj">对象</param>
        /// <param name="fileName">要写的文件名</param>
        public static void SaveToXmlfile(Object obj, String fileName)
        {
            // OpenOrCreate followed by SetLength(0) empties an existing file before writing, so a
            // longer old file leaves no trailing content. The XML text is written in
            // Encoding.Default.
            FileStream fs = new FileStream(fileName, FileMode.OpenOrCreate);
            fs.SetLength(0);
            TextWriter textWriter = new StreamWriter(fs, System.Text.Encoding.Default);
            XmlSerializer serializer = new XmlSerializer(obj.GetType());
            serializer.Serialize(textWriter, obj);
            textWriter.Close();
        }

        /// <summary>
        /// 转换成XML字符串
        /// </summary>
        public static string XmlToString(object obj)
        {
            // The bytes come from XmlToByte, which returns null when serialization fails, and are
            // decoded with Encoding.Default.
            return Encoding.Default.GetString(XmlToByte(obj));
        }

        /// <summary>
        /// 将XML对象转换成字节数组
        /// </summary>
        /// <param name="obj"></param>
        public static byte[] XmlToByte(object obj)
        {
            try
            {
                // A new XmlSerializer is built for the runtime type on each call. A null obj, or a
                // type the serializer cannot handle, returns null; SelfIPInfo.ToByte relies on
                // this.
                System.Xml.Serialization.XmlSerializer xmlObj = new System.Xml.Serialization.XmlSerializer(obj.GetType());
                MemoryStream ms = new MemoryStream();
                xmlObj.Serialize(ms, obj);
                return ms.ToArray();
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// 把对象转换成字符串
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public static String ToBase64String(Object obj)
        {
            try
            {
                System.IO.MemoryStream ms = new System.IO.MemoryStream();
                // The object is serialized with BinaryFormatter and the bytes are Base64-encoded;
                // a failure returns the empty string, not null.
                System.Runtime.Serialization.Formatters.Binary.BinaryFormatter f = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                f.Serialize(ms, obj);
                return Convert.ToBase64String(ms.ToArray());
            }
            catch
            {
                return string.Empty;
            }
        }


        /// <summary>
        /// 从字符串中获取对象
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static Object FromBase64String(String s)
        {
            try
            {
                System.Runtime.Serialization.Formatters.Binary.BinaryFormatter f = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                // The binder limits what can be rebuilt to NetworkTypeBinder's list, so text that
                // encodes any other type returns null, as do invalid Base64 and every other
                // failure.
                f.Binder = new NetworkTypeBinder();
                MemoryStream ms;
                ms = new MemoryStream(Convert.FromBase64String(s));
                return f.Deserialize(ms);
            }
            catch
            {
                //null则说明转换失败
                return null;
            }
        }


        /// <summary>
        /// 把对象转换为二进制数据
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public static byte[] ToBytes(Object obj)
        {
            // When serialization fails, ToStream returns null and this call throws a
            // NullReferenceException.
            return ToStream(obj).ToArray();
        }

        /// <summary>
        /// 把对象转换为内存流
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public static MemoryStream ToStream(Object obj)
        {
            try
            {
                MemoryStream ms = new MemoryStream();
                System.Runtime.Serialization.Formatters.Binary.BinaryFormatter f = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                f.Serialize(ms, obj);
                // The stream is rewound to 0 so callers can read or send it at once; a failure
                // returns null.
                ms.Position = 0;
                return ms;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// 从二进制数据中获取对象
        /// </summary>
        /// <param name="bytes"></param>
        /// <returns></returns>
        public static Object ToObject(byte[] bytes)
        {
            try
            {
                MemoryStream ms;
                ms = new MemoryStream(bytes);
                // Defers to the MemoryStream overload, which applies the same binder and failure
                // handling.
                return ToObject(ms);
            }
            catch
            {
                //null则说明转换失败
                return null;
            }
        }

        /// <summary>
        /// 从内存流中获取对象
        /// </summary>
        /// <param name="ms"></param>
        /// <returns></returns>
        public static Object ToObject(MemoryStream ms)
        {
            try
            {
                System.Runtime.Serialization.Formatters.Binary.BinaryFormatter f;
                f = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                f.Binder = new NetworkTypeBinder();
                // The stream is rewound to 0, so a stream just filled by writing, as in
                // TcpRevObject, is read from its start. The binder rejects types not on its list,
                // and any exception gives null.
                ms.Position = 0;
                return f.Deserialize(ms);
            }
            catch
            {
                //null则说明转换失败
                return null;
            }
        }

        /// <summary>
        /// 网络数据只还原对方实际发送的类型，其它类型一律拒绝（转换失败）
        /// </summary>
        private sealed class NetworkTypeBinder : System.Runtime.Serialization.SerializationBinder
        {
            /// <summary>
            /// Matching is by exact Type: the list holds specific classes, enums and closed List
            /// types. Every type the formatter resolves by name must be one of these.
            /// </summary>
            private static readonly Type[] allowTypes = {
                typeof(UserInfoNode), typeof(MessageNode), typeof(FileNode), typeof(FolderNode), typeof(List<FileNode>), typeof(List<FolderNode>),
                typeof(ChatForm.VideoData), typeof(ChatForm.AudioData), typeof(Threads.ShareScreenThread.ScreenNode),
                typeof(List<IPEndPoint>), typeof(IPEndPoint), typeof(IPAddress), typeof(AddressFamily), typeof(Version), typeof(FileAttributes),
                typeof(Bitmap), typeof(Font), typeof(FontStyle), typeof(GraphicsUnit), typeof(Color) };

            public override Type BindToType(string assemblyName, string typeName)
            {
                // Type.GetType returns null for names it cannot resolve, and null is not in the
                // list, so such names are rejected the same way. The SerializationException
                // reaches the callers' catch blocks, which return null.
                Type t = Type.GetType(typeName + ", " + assemblyName);
                if (Array.IndexOf(allowTypes, t) < 0)
                {
                    throw new System.Runtime.Serialization.SerializationException(typeName);
                }
                return t;
            }
        }

        /// <summary>
        /// 获取网页内容，失败时重试5次
        /// </summary>
        /// <param name="URL">网址</param>
        /// <returns></returns>
        public static string GetUrlData(string URL)
        {
            // The default overload uses Encoding.Default and 5 retries, so up to 6 attempts in
            // total.
            return GetUrlData(URL, Encoding.Default, 5);
        }

        /// <summary>
        /// 获取网页内容
        /// </summary>
        /// <param name="URL">网址</param>
        /// <param name="strEncoding">网页编码</param>
        /// <param name="retryTimes">失败时的重试次数</param>
        /// <returns></returns>
        public static string GetUrlData(string URL, Encoding strEncoding, int retryTimes)
        {
            string result = "";
            // Each attempt has a 5-second timeout and a fixed Referer header. The Uri and the
            // request are created before the try, so a malformed URL throws to the caller instead
            // of being retried.
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(new Uri(URL));
            request.Method = "GET";
            request.Timeout = 5000;
            request.Referer = "http://www.site.example";
            try
            {
                HttpWebResponse response = (HttpWebResponse)request.GetResponse();
                StreamReader reader = new StreamReader(response.GetResponseStream(), strEncoding);
                result = reader.ReadToEnd();
                response.Close();
            }
            catch
            {
                //失败则重试
                if (retryTimes > 0)
                {
                    // Retries by recursion with one fewer attempt left, building a new request
                    // each time. If every attempt fails, the result stays the empty string, the
                    // same as an empty page.
                    result = GetUrlData(URL, strEncoding, retryTimes - 1);
                }
            }
            return result;
        }

        /// <summary>
        /// 显示用户输入对话框
        /// </summary>
        /// <param name="Title">标题</param>
        /// <param name="Text">文本框前显示的文本内容</param>
        /// <returns></returns>
        public static string InputBox(string Title, string Text)
        {
            return InputBox(Title, Text, string.Empty);
        }

        /// <summary>
        /// 显示用户输入对话框
        /// </summary>
        /// <param name="Title">标题</param>
        /// <param name="Text">文本框前显示的文本内容</param>
        /// <param name="DefaultText">文本框先显示的默认文本内容</param>
        public static string InputBox(string Title, string Text, string DefaultText)
        {
            // The one-element array is the channel back from InputBoxForm: whatever the form
            // stores in result[0] is read after the modal ShowDialog returns, and it is null if
            // nothing was stored.
            string[] result = new string[1];
            InputBoxForm vbox = new InputBoxForm(Title, Text, DefaultText, result);
            vbox.BackColor = MyForm.AllBackColor;
            vbox.ShowDialog();
            return result[0];
        }

        /// <summary>
        /// 判断用户的昵称是否合法
        /// </summary>
        /// <param name="UserName"></param>
        /// <returns></returns>
        public static bool IsUserNameLegal(string UserName)
        {
            // The limit is 12 bytes in Encoding.Default, not 12 characters. With a code page that
            // uses two bytes per Chinese character, six such characters already reach it.
            return Encoding.Default.GetBytes(UserName).Length <= 12;
        }

        /// <summary>
        /// 绘制一个渐变的圆角按钮矩形
        /// </summary>
        public static void DrawRectButton(Graphics graphics, Rectangle ButtonRect, Color BackColor, float deep)
        {
            // The upper band is a gradient from deep1 to deep2 times the background brightness,
            // and the lower band from deep3 to deep4. With deep 0.5, the top runs from 1.0 to 0.5
            // and the bottom from 0.45 to 0.6.
            float deep1 = 2 * deep;
            float deep2 = 1 * deep;
            float deep3 = 0.9f * deep;
            float deep4 = 1.2f * deep;
            int penWidth = 1;
            int cornerSize = 4;
            Rectangle rect;
            System.Drawing.Drawing2D.LinearGradientBrush brush;
            // Both bands are drawn at the Graphics origin, so only ButtonRect's Width and Height
            // are used. For Height 21, Convert.ToInt32 rounds 10.5 to the even 10: the top band is
            // 11 rows from row 0, and the bottom band starts at row 10 with height 11, overlapping
            // by one row.
            rect = new Rectangle(0, 0, ButtonRect.Width, (Convert.ToInt32((float)(ButtonRect.Height / 2.0)) + 1));
            brush = new System.Drawing.Drawing2D.LinearGradientBrush(rect, GetDeeperColor(BackColor, deep1), GetDeeperColor(BackColor, deep2), System.Drawing.Drawing2D.LinearGradientMode.Vertical);
            graphics.FillRectangle(brush, brush.Rectangle);
            rect = new Rectangle(0, Convert.ToInt32((float)(ButtonRect.Height / 2.0)), ButtonRect.Width, (ButtonRect.Height - Convert.ToInt32((float)(ButtonRect.Height / 2.0))));
            brush = new System.Drawing.Drawing2D.LinearGradientBrush(rect, GetDeeperColor(BackColor, deep3), GetDeeperColor(BackColor, deep4), System.Drawing.Drawing2D.LinearGradientMode.Vertical);
            graphics.FillRectangle(brush, brush.Rectangle);
            brush.Dispose();
            // The outline is a rectangle two pixels smaller than the button, plus four 4-pixel
            // corner arcs drawn over its corners at the same inset.
            Pen pen = new Pen(GetDeeperColor(BackColor, 0.9f), penWidth);
            rect = new Rectangle(0, 0, ButtonRect.Width - 2, ButtonRect.Height - 2);
            graphics.DrawRectangle(pen, rect);
            graphics.DrawArc(pen, 0, 0, cornerSize, cornerSize, -180, 90);
            graphics.DrawArc(pen, ((ButtonRect.Width - cornerSize) - 2), 0, cornerSize, cornerSize, -90, 90);
            checked {
                graphics.DrawArc(pen, ((ButtonRect.Width - cornerSize) - 2), ((ButtonRect.Height - cornerSize) - 2), cornerSize, cornerSize, 0, 90);
            }
            graphics.DrawArc(pen, 0, ((ButtonRect.Height - cornerSize) - 2), cornerSize, cornerSize, 90, 90);
            pen.Dispose();
        }

        /// <summary>
        /// 设置窗口的位置
        /// </summary>
        /// <param name="myForm"></param>
        public static void SetRandomFormLocation(Form myForm)
        {
            int startx, starty;
            // The form is centred on the primary screen's working area, then each axis is shifted
            // by a random offset from -100 to 99. For example, a 400-pixel-wide form on a
            // 1920-pixel area starts at x 760 plus the offset.
            startx = (Screen.PrimaryScreen.WorkingArea.Width - myForm.Width) / 2;
            starty = (Screen.PrimaryScreen.WorkingArea.Height - myForm.Height) / 2;
            Random rand = new Random();
            startx += rand.Next(-100, 100);
            starty += rand.Next(-100, 100);
            myForm.Location = new System.Drawing.Point(startx, starty);
        }

        /// <summary>
        /// 修正窗体位置进入活动屏幕
        /// </summary>
        /// <param name="frm"></param>
        public static void SetLayout(Form frm)
        {
            // With zero offsets, the whole form must lie inside the primary screen's working area.
            SetLayout(frm, 0, 0);
        }

        /// <summary>
        /// 修正窗体位置进入活动屏幕
        /// </summary>
        /// <param name="frm"></param>
        public static void SetLayout(Form frm, int xoffset, int yoffset)
        {
            // The offsets let the form extend that many pixels past each edge of the primary
            // working area, measured from 0,0. Whenever a correction is made, the form is first
            // shrunk to its MinimumSize on that axis and then moved. With xoffset 10 and Width 300
            // on a 1920-wide area, Left may range from -10 to 1630.
            if (frm.Left < (0 - xoffset))
            {
                frm.Width = frm.MinimumSize.Width;
                frm.Left = 0 - xoffset;
            }

            if (frm.Left > (Screen.PrimaryScreen.WorkingArea.Width - (frm.Width - xoffset)))
            {
                frm.Width = frm.MinimumSize.Width;
                frm.Left = Screen.PrimaryScreen.WorkingArea.Width - (frm.Width - xoffset);
            }

            if (frm.Top < (0 - yoffset))
            {
                frm.Height = frm.MinimumSize.Height;
                frm.Top = 0 - yoffset;
            }

            if (frm.Top > (Screen.PrimaryScreen.WorkingArea.Height - (frm.Height - yoffset)))
            {
                frm.Height = frm.MinimumSize.Height;
                frm.Top = Screen.PrimaryScreen.WorkingArea.Height - (frm.Height - yoffset);
            }
        }

        /// <summary>
        /// 判断窗体是否存在且未被释放
        /// </summary>
        /// <param name="frm"></param>
        public static bool IsFormExist(Form frm)
        {
            // A form that has been closed after Show is disposed, so it counts as missing here as
            // well.
            if ((frm == null) || frm.IsDisposed)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// 压缩文件
        /// </summary>
        /// <param name="srcFileName"></param>
        /// <param name="desFileName"></param>
        public static void CompressFile(string srcFileName, string desFileName)
        {
            // Both files are opened here and closed by the stream overload: the source explicitly,
            // and the destination through the GZipStream, since leaveOpen is false.
            FileStream srcStream = new FileStream(srcFileName, FileMode.Open);
            FileStream desStream = new FileStream(desFileName, FileMode.OpenOrCreate, FileAccess.Write);
            CompressFile(srcStream, desStream);
        }

        /// <summary>
        /// 压缩文件
        /// </summary>
        /// <param name="srcStream"></param>
        /// <param name="desStream"></param>
        public static void CompressFile(Stream srcStream, Stream desStream)
        {
            // The destination is emptied first, so it must support SetLength. The copy loop stops
            // at the first short read from the source.
            desStream.SetLength(0);
            System.IO.Compression.GZipStream desGZStream = new System.IO.Compression.GZipStream(desStream, System.IO.Compression.CompressionMode.Compress, false);
            byte[] buffer = new byte[bufferSize];
            int len = 0;
            do
            {
                len = srcStream.Read(buffer, 0, buffer.Length);
                desGZStream.Write(buffer, 0, len);
            }
            while (len == buffer.Length);
            // Both streams end up closed, including the caller's destination, through the
            // GZipStream.
            srcStream.Close();
            desGZStream.Flush();
            desGZStream.Close();
        }

        /// <summary>
        /// 解压缩文件
        /// </summary>
        /// <param name="srcFileName"></param>
        /// <param name="desFileName"></param>
        public static void DecompressFile(string srcFileName, string desFileName)
        {
            // Opens both files and leaves closing them to the stream overload; an existing
            // destination is emptied there.
            FileStream srcStream = new FileStream(srcFileName, FileMode.Open);
            FileStream desStream = new FileStream(desFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
            DecompressFile(srcStream, desStream);
        }

        /// <summary>
        /// 解压缩文件
        /// </summary>
        /// <param name="srcStream"></param>
        /// <param name="desStream"></param>
        public static void DecompressFile(Stream srcStream, Stream desStream)
        {
            // An error is captured and rethrown only after the finally block has closed both
            // streams, so the files are released even when the compressed data is corrupt.
            Exception ex = null;
            try
            {
                desStream.SetLength(0);
                System.IO.Compression.GZipStream srcGZStream = new System.IO.Compression.GZipStream(srcStream, System.IO.Compression.CompressionMode.Decompress, false);
                byte[] buffer = new byte[bufferSize];
                int len = 0;
                do
                {
                    len = srcGZStream.Read(buffer, 0, buffer.Length);
                    desStream.Write(buffer, 0, len);
                }
                while (len == buffer.Length);
            }
            catch (Exception ee)
            {
                ex = ee;
            }
            finally
            {
                srcStream.Close();
                // The destination is closed as well; OpenChatPicture still reads its MemoryStream
                // afterwards through ToArray, which works on a closed MemoryStream.
                desStream.Close();
            }

            if (ex != null)
            {
                throw ex;
            }
        }

        /// <summary>
        /// 打开聊天图片
        /// </summary>
        /// <param name="imgMD5"></param>
        /// <returns></returns>
        public static string OpenChatPicture(string imgMD5)
        {
            try
            {
                // The file name is the MD5 of the picture's RTF text, so the lookup key and the
                // integrity check use the same value.
                string fileName = Path.Combine(FileSendSetting.ChatPictureFolderPath, imgMD5);
                if (!File.Exists(fileName))
                {
                    return string.Empty;
                }

                FileStream srcStream = new FileStream(fileName, FileMode.Open, FileAccess.Read);

                MemoryStream desStream = new MemoryStream();
                DecompressFile(srcStream, desStream);
                // The file is decompressed and decoded as ASCII, matching SaveChatPicture. If the
                // text's MD5 differs from the name, the file is deleted and the empty string is
                // returned, so TrunToPicture leaves that marker as text.
                string rtfString = Encoding.ASCII.GetString(desStream.ToArray());
                //校验文件
                if (imgMD5 != GetStringMD5(rtfString))
                {
                    File.Delete(fileName);
                    return string.Empty;
                }
                return rtfString;
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// 保存聊天图片
        /// </summary>
        /// <param name="imgMD5"></param>
        /// <param name="imgStr"></param>
        public static void SaveChatPicture(string imgMD5, string imgStr)
        {
            // An existing file with this name is left untouched; the name is the MD5 of the
            // content, so the same name means the same picture text.
            string fileName = Path.Combine(FileSendSetting.ChatPictureFolderPath, imgMD5);
            if (File.Exists(fileName))
            {
                return;
            }

            // The text is encoded as ASCII, the encoding OpenChatPicture decodes with;
            // CompressFile empties the file and closes both streams.
            FileStream desStream = new FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Write);
            desStream.SetLength(0);
            MemoryStream srcStream = new MemoryStream(Encoding.ASCII.GetBytes(imgStr));
            CompressFile(srcStream, desStream);
        }

        /// <summary>
        /// 将文本插入到RTB.Text的最后
        /// </summary>
        /// <param name="srcRTB"></param>
        /// <param name="msgStr"></param>
        public static void RtfInsertText(RichTextBox srcRTB, string msgStr, Font msgFont, Color msgColor, int txtIndent)
        {
            // This overload does not scroll the box to the caret.
            RtfInsertText(srcRTB, msgStr, msgFont, msgColor, txtIndent, false);
        }

        /// <summary>
        /// 将文本插入到RTB.Text的最后，并调整光标到最尾部
        /// </summary>
        /// <param name="srcRTB"></param>
        /// <param name="msgStr"></param>
        /// <param name="msgFont"></param>
        /// <param name="msgColor"></param>
        /// <param name="txtIndent"></param>
        /// <param name="IsScrollToCaret"></param>
        public static void RtfInsertText(RichTextBox srcRTB, string msgStr, Font msgFont, Color msgColor, int txtIndent, bool IsScrollToCaret)
        {
            // start and valueStart both hold the length before appending, so both selections cover
            // exactly the appended message and its newline, which receive the font, colour and
            // indent. Application.DoEvents at the end lets pending messages, repaints included,
            // run before returning.
            int start = srcRTB.Text.Length;
            srcRTB.SelectionStart = start;
            int valueStart = srcRTB.Text.Length;
            srcRTB.AppendText(msgStr + Environment.NewLine);
            srcRTB.Select(valueStart, srcRTB.Text.Length - valueStart);
            srcRTB.SelectionFont = msgFont;
            srcRTB.SelectionColor = msgColor;
            srcRTB.SelectionStart = srcRTB.Text.Length;
            srcRTB.Select(start, srcRTB.Text.Length - start);
            srcRTB.SelectionIndent = txtIndent;
            srcRTB.SelectionStart = srcRTB.Text.Length;
            if (IsScrollToCaret)
            {
                srcRTB.ScrollToCaret();
            }
            Application.DoEvents();
        }

        /// <summary>
        /// 在指定的字符串中，使用新的值替换字符串
        /// </summary>
        /// <param name="source"></param>
        /// <param name="oldStr"></param>
        /// <param name="newStr"></param>
        public static void ReplaceString(ref string source, string oldStr, string newStr)
        {
            // Every occurrence is replaced, and the new string is returned through ref because
            // strings are immutable.
            source = source.Replace(oldStr, newStr);
        }

        /// <summary>
        /// 从Rtf文本中搜索图片并属性替换
        /// </summary>
        /// <param name="rtf"></param>
        public static string CollectImagesFromRtf(string rtf)
        {
            //获取Rtf中的图片区块的开始位置，每次检查到有图就替换并保存相应图片
            string headMatchStr = "{\\pict";

            //检查是否有图片存在
            while (rtf.Contains(headMatchStr))
            {
                // Each pass takes the first {\pict block up to the first closing brace after it,
                // saves it under its MD5, and replaces every copy of it with [PIC:md5]. The loop
                // ends when no block remains, and identical pictures are saved once.
                int startPos = rtf.IndexOf(headMatchStr);
                int endPos = rtf.IndexOf("}", startPos);
                string imgStr = rtf.Substring(startPos, endPos - startPos + 1);
                string imgMD5 = GetStringMD5(imgStr);

                SaveChatPicture(imgMD5, imgStr);

                //处理完毕直接替换Rtf中的图片内容，方便代码可以继续检索下一张图
                ReplaceString(ref rtf, imgStr, string.Format("[PIC:{0}]", imgMD5));
            }

            //获取最终的文本
            RichTextBox tempRTB = new RichTextBox();
            // Loading the rewritten RTF into a temporary RichTextBox and reading Text strips the
            // formatting, leaving plain text in which each picture appears as its [PIC:...]
            // marker. The result is trimmed.
            tempRTB.Rtf = rtf;
            return tempRTB.Text.Trim();
        }

        /// <summary>
        /// 从图片图片文本中搜索图片种类
        /// </summary>
        /// <param name="srcStr"></param>
        /// <param name="chatImages"></param>
        public static void CollectImagesFromText(string srcStr, List<string> chatImages)
        {
            //检查是否有图片存在
            while (srcStr.Contains("[PIC:"))
            {
                //处理前检查字符串是否全是图片字符串，进行优化
                int headPos = srcStr.IndexOf("[PIC:");
                // A marker counts only if it is exactly 38 characters from [ to ]: 5 for [PIC:, 32
                // hex digits from GetStringMD5, and the ]. A [PIC: with no later ] gives endPos -1
                // and fails the test. Each hash is added once, and the string is then cut just
                // past [PIC:, so the loop ends.
                int endPos = srcStr.IndexOf("]", headPos);
                if ((endPos - headPos + 1) == 38)
                {
                    string md5Str = srcStr.Substring(headPos + 5, 32);
                    if (!chatImages.Contains(md5Str))
                    {
                        chatImages.Add(md5Str);
                    }
                }
                //去掉处理过的图片。查找一次图片直接跳过5个字符
                srcStr = srcStr.Substring(headPos + 5);
            }
        }

        /// <summary>
        /// 将RTB中隐含的图片显示出来
        /// </summary>
        /// <param name="srcRTB"></param>
        public static void TrunToPicture(RichTextBox srcRTB)
        {
            List<string> chatImages = new List<string>();
            // Markers are searched in the box's Rtf, where they appear as literal text. Each one
            // is replaced by the stored picture RTF; markers whose file is missing or fails the
            // MD5 check stay as text, and Rtf is reassigned only when at least one marker was
            // found.
            CollectImagesFromText(srcRTB.Rtf, chatImages);
            if (chatImages.Count > 0)
            {
                string result = srcRTB.Rtf;
                foreach (string item in chatImages)
                {
                    string resultRtf = OpenChatPicture(item);
                    if (resultRtf != string.Empty)
                    {
                        result = result.Replace(string.Format("[PIC:{0}]", item), resultRtf);
                    }
                }
                srcRTB.Rtf = result;
            }
        }

        /// <summary>
        /// 显示数据表中的内容到RTB
        /// </summary>
        /// <param name="rtb"></param>
        /// <param name="newTable"></param>
        public static void DisplayDataTableToRtb(RichTextBox rtb, DataTable newTable, string selfName, string remoteName, bool IsConvertPic)
        {
            Font dateFont = new Font("宋体", 9);
            // The sentinel date only has to differ from the first row's date for the first date
            // header to print.
            DateTime dt = new DateTime(1000, 1, 1);
            //通过这个语句将最近的记录显示在最下方，因为该项目是倒叙的
            for (int i = newTable.Rows.Count, k = 0; k <= i - 1; k++)
            {
                // Rows are read from last to first, so a table whose newest record comes first
                // ends with that record at the bottom of the box.
                DataRow row = newTable.Rows[newTable.Rows.Count - k - 1];
                // Columns by index: 1 is a bool, true for the remote side (remoteName, blue) and
                // false for this side (selfName, green); 2 is the send time as a string of
                // DateTime ticks; 3 the text; 4 the font name; 5 the size as int; 6 the ARGB
                // colour. A value of another type makes its cast throw.
                long sendTime = long.Parse((string)row[2]);
                DateTime dt2 = new DateTime(sendTime);
                // Each time the calendar date changes between consecutive rows, a blank line, the
                // date indented 10, and a rule line are written; the message text itself is
                // indented 12.
                if (dt2.Date != dt.Date)
                {
                    Font vdate = new Font(dateFont, FontStyle.Bold);
                    Color ccolor = Color.FromArgb(53, 104, 187);
                    RtfInsertText(rtb, string.Empty, vdate, ccolor, 0);
                    RtfInsertText(rtb, string.Format("日期:{0}", dt2.ToShortDateString()), vdate, ccolor, 10);
                    RtfInsertText(rtb, "_____________________________________________________", new Font("宋体", 6, FontStyle.Bold), ccolor, 0);
                    dt = dt2;
                }

                if ((bool)row[1])
                {
                    RtfInsertText(rtb, string.Format("{0} {1}", remoteName, dt2.ToLongTimeString()), dateFont, Color.Blue, 0);
                    RtfInsertText(rtb, (string)row[3], new Font((string)row[4], (int)row[5]), Color.FromArgb((int)row[6]), 12);
                }
                else
                {
                    RtfInsertText(rtb, string.Format("{0} {1}", selfName, dt2.ToLongTimeString()), dateFont, Color.Green, 0);
                    RtfInsertText(rtb, (string)row[3], new Font((string)row[4], (int)row[5]), Color.FromArgb((int)row[6]), 12);
                }
            }

            // Pictures are restored only when asked, after all rows have been appended, so the
            // whole Rtf is rewritten just once.
            if (IsConvertPic)
            {
                TrunToPicture(rtb);
            }
        }

        /// <summary>
        /// 获取大图标
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public static Bitmap getLargeIconFromFIle(string fileName, int iconIndex)
        {
            try
            {
                IntPtr hIcon;
                IntPtr hIcon2;
                hIcon = IntPtr.Zero;
                hIcon2 = IntPtr.Zero;
                Icon icon = null;
                string shell32Path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "shell32.dll");
                // Icon 0 of shell32.dll in the system folder is loaded first and kept as the
                // fallback for every later failure.
                UnsafeNativeMethods.ExtractIcon(shell32Path, 0, ref hIcon, ref hIcon2, 1);
                icon = Icon.FromHandle(hIcon);
                string extname = Path.GetExtension(fileName);
                try
                {
                    if (!string.IsNullOrEmpty(extname))
                    {
                        // Executables get index 2 of shell32.dll. Other extensions are looked up
                        // in HKEY_CLASSES_ROOT: the extension key's default value names a type
                        // key, whose DefaultIcon default value reads path,index, so "app.dll,3"
                        // gives app.dll and index 3. A missing key, or a value without a comma,
                        // throws and returns the fallback.
                        if (extname.ToUpper() == ".EXE")
                        {
                            fileName = shell32Path;
                            iconIndex = 2;
                        }
                        else
                        {
                            Microsoft.Win32.RegistryKey tempRegKey = Microsoft.Win32.Registry.ClassesRoot;
                            if (tempRegKey.OpenSubKey(extname) != null)
                            {

                                tempRegKey = tempRegKey.OpenSubKey(tempRegKey.OpenSubKey(extname).GetValue("").ToString());
                                tempRegKey = tempRegKey.OpenSubKey("DefaultIcon");
                                string[] tmpStrArr = tempRegKey.GetValue("").ToString().Split(",".ToCharArray());
                                fileName = tmpStrArr[0];
                                iconIndex = int.Parse(tmpStrArr[1]);
                            }
                        }
                        // If hIcon2 is zero after this call, the fallback icon is returned;
                        // otherwise the handle in hIcon is converted.
                        FileSend.UnsafeNativeMethods.ExtractIcon(fileName, iconIndex, ref hIcon, ref hIcon2, 1);

                        if (hIcon2 == IntPtr.Zero)
                        {
                            return icon.ToBitmap();
                        }
                        else
                        {
                            return Icon.FromHandle(hIcon).ToBitmap();
                        }
                    }
                    return icon.ToBitmap();
                }
                catch
                {
                    return icon.ToBitmap();
                }
            }
            catch
            {
                // If anything fails before the fallback icon exists, the FileIcon bitmap from the
                // resources is returned.
                return GetBitmapResource("FileIcon");
            }
        }

        /// <summary>
        /// 获取小图标
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        internal static Bitmap getSmallIconFromFIle(string fileName, int iconIndex)
        {
            // Uses the same lookup as getLargeIconFromFIle; the one difference is that a
            // successful extraction converts hIcon2 instead of hIcon, so changes to either method
            // must be mirrored in the other.
            try
            {
                IntPtr hIcon;
                IntPtr hIcon2;
                hIcon = IntPtr.Zero;
                hIcon2 = IntPtr.Zero;
                Icon icon = null;
                string shell32Path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "shell32.dll");
                UnsafeNativeMethods.ExtractIcon(shell32Path, 0, ref hIcon, ref hIcon2, 1);
                icon = Icon.FromHandle(hIcon);
                string extname = Path.GetExtension(fileName);
                try
                {
                    if (!string.IsNullOrEmpty(extname))
                    {
                        if (extname.ToUpper() == ".EXE")
                        {
                            fileName = shell32Path;
                            iconIndex = 2;
                        }
                        else
                        {
                            Microsoft.Win32.RegistryKey tempRegKey = Microsoft.Win32.Registry.ClassesRoot;
                            if (tempRegKey.OpenSubKey(extname) != null)
                            {

                                tempRegKey = tempRegKey.OpenSubKey(tempRegKey.OpenSubKey(extname).GetValue("").ToString());
                                tempRegKey = tempRegKey.OpenSubKey("DefaultIcon");
                                string[] tmpStrArr = tempRegKey.GetValue("").ToString().Split(",".ToCharArray());
                                fileName = tmpStrArr[0];
                                iconIndex = int.Parse(tmpStrArr[1]);
                            }
                        }
                        FileSend.UnsafeNativeMethods.ExtractIcon(fileName, iconIndex, ref hIcon, ref hIcon2, 1);

                        if (hIcon2 == IntPtr.Zero)
                        {
                            return icon.ToBitmap();
                        }
                        else
                        {
                            return Icon.FromHandle(hIcon2).ToBitmap();
                        }
                    }
                    return icon.ToBitmap();
                }
                catch
                {
                    return icon.ToBitmap();
                }
            }
            catch
            {
                return GetBitmapResource("FileIcon");
            }
        }

        /// <summary>
        /// 获取大文件夹图标
        /// </summary>
        /// <returns></returns>
        internal static Bitmap getLargeFolderIcon()
        {
            try
            {
                IntPtr hIcon;
                IntPtr hIcon2;
                hIcon = IntPtr.Zero;
                hIcon2 = IntPtr.Zero;
                Icon icon = null;
                string shell32Path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "shell32.dll");
                // Index 3 of shell32.dll serves as the folder icon; this method converts hIcon,
                // and the FolderIcon resource is returned on any error.
                UnsafeNativeMethods.ExtractIcon(shell32Path, 3, ref hIcon, ref hIcon2, 1);
                icon = Icon.FromHandle(hIcon);
                return icon.ToBitmap();
            }
            catch
            {
                return GetBitmapResource("FolderIcon");
            }
        }

        /// <summary>
        /// 获取小文件夹图标
        /// </summary>
        /// <returns></returns>
        internal static Bitmap getSmallFolderIcon()
        {
            try
            {
                IntPtr hIcon;
                IntPtr hIcon2;
                hIcon = IntPtr.Zero;
                hIcon2 = IntPtr.Zero;
                Icon icon = null;
                string shell32Path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "shell32.dll");
                UnsafeNativeMethods.ExtractIcon(shell32Path, 3, ref hIcon, ref hIcon2, 1);
                // Same extraction as getLargeFolderIcon, but reads hIcon2. A zero handle makes
                // Icon.FromHandle throw, which falls back to the resource bitmap.
                icon = Icon.FromHandle(hIcon2);
                return icon.ToBitmap();
            }
            catch
            {
                return GetBitmapResource("FolderIcon");
            }
        }

        /// <summary>
        /// 将文件的大小格式化
        /// </summary>
        /// <param name="fileLength">文件大小</param>
        /// <param name="pointPostion">显示几个小数位</param>
        /// <returns></returns>
        public static string getFileLengthLevel(long fileLength, int pointPostion)
        {
            string fileLengthStr = "";
            // A negative length prints as 未知. Lengths of 0–1023 print with no decimals and B;
            // larger ones print as KB, MB or GB with pointPostion decimals in the current
            // culture's N format. With a period as the decimal separator, 1536 with pointPostion 1
            // gives 1.5 KB, and 5368709120 gives 5.0 GB.
            float fileLeng = Convert.ToSingle(fileLength);
            if (fileLength < 0)
            {
                fileLengthStr = "未知";
            }
            else if (fileLength >= 0 && fileLength <= 1023)
            {
                fileLengthStr = fileLeng.ToString("N0") + " B";
            }
            else if (fileLength >= 1024 && fileLength <= (1024 * 1024 - 1))
            {
                float valueResult1 = fileLeng / 1024;
                fileLengthStr = valueResult1.ToString("N" + pointPostion.ToString()) + " KB";
            }
            else if (fileLength >= (1024 * 1024) && fileLength <= (1024 * 1024 * 1024 - 1))
            {
                float valueResult2 = fileLeng / 1024 / 1024;
                fileLengthStr = valueResult2.ToString("N" + pointPostion.ToString()) + " MB";
            }
            else
            {
                fileLengthStr = (fileLeng / 1024 / 1024 / 1024).ToString("N" + pointPostion.ToString()) + " GB";
            }
            return fileLengthStr;
        }

        /// <summary>
        /// 创建多层文件夹
        /// </summary>
        /// <param name="folderName"></param>
        /// <returns></returns>
        public static bool CreateMultiFolder(string folderName)
        {
            try
            {
                // Recurses up to the first existing ancestor and creates the folders on the way
                // back down. Because the catch rethrows every error, it either returns true or
                // throws.
                if (Directory.Exists(folderName))
                {
                    return true;
                }

                string parentName = Path.GetDirectoryName(folderName);

                if (!Directory.Exists(parentName))
                {
                    if (!CreateMultiFolder(parentName)) return false;
                }

                Directory.CreateDirectory(folderName);
                return true;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 释放资源文件
        /// </summary>
        /// <param name="resourceName"></param>
        public static void ReleaseResourceFile(string resourceName, string fileName)
        {
            // The named resource must be a byte array of gzip data. It is decompressed into
            // fileName, which is created or overwritten, and DecompressFile closes both streams.
            FileStream tempStream = new FileStream(fileName, FileMode.Create, FileAccess.Write);
            byte[] vData = (byte[])GetObjectResource(resourceName);
            MemoryStream memStream = new MemoryStream(vData);
            DecompressFile(memStream, tempStream);
        }

        /// <summary>
        /// 开始一个进程
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="args"></param>
        /// <returns></returns>
        public static System.Diagnostics.Process RunApp(string fileName, string args)
        {
            try
            {
                // Arguments are passed as one string. The started Process is returned for the
                // caller to wait on or dispose, and any failure to start returns null.
                System.Diagnostics.ProcessStartInfo startInfo = new System.Diagnostics.ProcessStartInfo();
                startInfo.FileName = fileName;
                startInfo.Arguments = args;
                System.Diagnostics.Process program = new System.Diagnostics.Process();
                program.StartInfo = startInfo;
                program.Start();
                return program;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// 使用声卡播放wav文件
        /// </summary>
        /// <param name="wavFileName"></param>
        /// <returns></returns>
        public static void PlayWavFile(string wavFileName)
        {
            try
            {
                if (File.Exists(wavFileName))
                {
                    // SoundPlayer.Play loads and plays on another thread and returns at once. A
                    // missing file does nothing, and errors are ignored.
                    System.Media.SoundPlayer soundplayer = new System.Media.SoundPlayer(wavFileName);
                    soundplayer.Play();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// 判断程序是否运行在Windows上
        /// </summary>
        public static bool IsRunOnWindows()
        {
            // Only PlatformID.Unix is excluded; every other value of Platform counts as Windows.
            return !(Environment.OSVersion.Platform == PlatformID.Unix);
        }
    }
}
