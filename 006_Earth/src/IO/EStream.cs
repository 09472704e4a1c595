/*
 * Serializes values into a growable byte array at two granularities. Bit-packed writers (WB, W2B,
 * W8B and the compact integer and text forms built on them) place bits most significant first at a
 * byte index plus a bit offset. Byte-aligned writers (Write, WriteByte and the fixed-width
 * helpers) work on whole bytes. m_position and m_bit form the shared cursor, and each byte-aligned
 * call first moves a cursor that sits inside a byte up to the next byte, so mixing the two styles
 * leaves padding. Ensure and EnsureCapacity extend the used length and the array before writes,
 * and readers must call the mirror methods in the writers' order.
 */
using System;
using System.IO;
using System.Text;

namespace Earth.IO
{
    public class EStream
    {
        /// <summary>
        /// Backing array; only the first m_length bytes are data, and the array may be longer.
        /// </summary>
        byte[] m_buffer;
        int m_length;
        int m_capacity;
        int m_position;
        /// <summary>
        /// Bit offset inside the byte at m_position, where 0 is the most significant bit; it stays
        /// within 0..7.
        /// </summary>
        int m_bit;

        const int MemStreamMaxLength = int.MaxValue;//2147483647
        /// <summary>
        /// Ceiling used once doubling the capacity would pass it.
        /// </summary>
        const int MaxArrayLength = 2147483591;

        public EStream(){
            m_buffer=new byte[256] ;
            m_length = 0;
            m_capacity = 256;
            m_position = 0;
            m_bit = 0;
        }
 
        /// <summary>
        /// The given array becomes the buffer itself and is not copied, so writes change the
        /// caller's array until growth replaces it; its full length counts as data.
        /// </summary>
        public EStream(byte[] bs) {
            if (bs == null || bs.Length==0) {
                m_buffer = new byte[256];
                m_length = 0;
                m_capacity = 256;
                m_position = 0;
                m_bit = 0;
                return;
            }
            m_buffer = bs;
            m_length = m_buffer.Length;
            m_position = 0;
           m_capacity = m_buffer.Length;

        }
        /// <summary>
        /// Base64 of the used bytes only, not the spare capacity; an empty stream gives an empty
        /// string.
        /// </summary>
        public string DataString()
        {
            if (m_length == 0)
            {
                return "";
            }
            string val = Convert.ToBase64String(m_buffer, 0, m_length);
            return val;
        }
        /// <summary>
        /// Inverse of DataString; null or empty input yields null rather than an empty stream.
        /// </summary>
        public static EStream StringData(string data)
        {
            if (data == null || data == "") return null;
            byte[] a= Convert.FromBase64String(data);
            return new EStream(a);
            
        }
        /// <summary>
        /// FileMode.Create replaces any existing file, and only the used bytes are written.
        /// </summary>
        public void SaveFile(string path)
        {
            FileStream fs = new FileStream(path, FileMode.Create);
            fs.Write(m_buffer, 0, m_length);
            fs.Close();
        }

        public static EStream OpenFile(string path)
        {
            byte[] bb= File.ReadAllBytes(path);
            return new EStream(bb);
        }
        public int Length
        {
            get
            {
                return m_length;
            }
        }

        public int Position
        {
            get
            {
                return m_position;
            }
            // Moving the cursor also resets the bit offset, so the next bit operation starts at
            // the top of that byte.
            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException("value", "ArgumentOutOfRange_NeedNonNegNum");
                }
                if (value > MemStreamMaxLength)
                {
                    throw new ArgumentOutOfRangeException("value", "ArgumentOutOfRange_StreamLength");
                }
                m_position = value;
                m_bit = 0;
            }
        }
 

        int Capacity
        {
            get
            {
                return m_capacity;
            }
            // Reallocates and copies the used bytes into the new array; a value of 0 drops the
            // array entirely.
            set
            {
                if (value < m_length)
                {
                    throw new ArgumentOutOfRangeException("value", "必须>长度!");
                }
                if (value != m_capacity)
                {
                    if (value > 0)
                    {
                        byte[] bs=new byte[value];
                        if (m_length > 0){
                            Array.Copy(m_buffer, 0, bs, 0, m_length);
                        }

                        m_buffer = bs;
                    }
                    else
                    {
                        m_buffer = null;
                    }
                    m_capacity = value;
                }
            }
        }
        /// <summary>
        /// Grows to at least 256 bytes and at least double the current size, so capacity 256
        /// needing 300 grows to 512; returns true only when the array was replaced, and a negative
        /// request from int overflow throws.
        /// </summary>
        bool EnsureCapacity(int value)
        {
            if (value < 0)
            {
                throw new IOException("IO.IO_StreamTooLong");
            }
            if (value > m_capacity)
            {
                int num = value;
                if (num < 256)
                {
                    num = 256;
                }
                if (num < m_capacity *2)
                {
                    num = m_capacity * 2;
                }
                // Near the array size limit, doubling gives way to the limit itself or to the
                // exact request.
                if (m_capacity * 2 > MaxArrayLength)
                {
                    int num2;
                    if (value <= MaxArrayLength)
                    {
                        num2 = MaxArrayLength;
                    }
                    else
                    {
                        num2 = value;
                    }
                    num = num2;
                }
                this.Capacity = num;
                return true;
            }
            return false;
        }
        /// <summary>
        /// Makes the byte at m_position part of the stream: when the cursor is on or past the last
        /// used byte, the length becomes m_position+1, so length 3 with position 3 gives length 4.
        /// Skipped bytes past the old length are zeroed unless a new array, already zero, was just
        /// allocated.
        /// </summary>
        void Ensure() {
            //我们只会让 position <= length
            if (m_position >= m_length - 1) {
                //如果 position==length-1下面需要进行长度的增加
                int newLength = m_position + 1;
                bool bl = m_position > m_length;
                if (newLength >= m_capacity)
                {

                    if (EnsureCapacity(newLength))
                    {

                        bl = false;
                    }
                }
                if (bl)
                {
                    Array.Clear(this.m_buffer, this.m_length, this.m_position - this.m_length);
                }
                this.m_length = newLength;
            }
        }
        /// <summary>
        /// Advances by salto bits and carries whole bytes into m_position, so bit 3 plus 8 lands on
        /// bit 3 of the next byte; at or past the used length the cursor stays in its byte and
        /// parks on bit 7.
        /// </summary>
        void MovPoint(int salto) {
            int movbit=m_bit+ salto;
            if (m_position >= m_length)
            {
                if (movbit > 7)
                {
                    m_bit = 7;
                    return;
                }
            }
            m_bit  =movbit %8;
            m_position += movbit/8;

        }
        /// <summary>
        /// Stores only the lowest bit of b at the cursor, setting or clearing it without touching
        /// the other seven bits.
        /// </summary>
        public void WB(byte b) {
            Ensure();
            if ((b & 1) == 1)
            {
                m_buffer[m_position] |= (byte)((0x80) >> m_bit);
            }
            else
            {
                m_buffer[m_position] &= (byte)~((0x80) >> m_bit);
            }
            MovPoint(1);

        }
        /// <summary>
        /// Yields 0 or 1 from the bit under the cursor.
        /// </summary>
        public byte RB()
        {
            byte data = m_buffer[m_position];
            data = (byte)((data & ((0x80) >> m_bit)) >> (7 - m_bit));
            MovPoint(1);
            return data;
        }
        //---------2字节-----------
        public void W2B(byte valoro)
        {
            // Writes the low two bits of valoro, the higher one first, starting at the cursor.
            Ensure();

            byte vv = m_buffer[m_position];
            if (m_bit < 7)
            {
                // Both bits fit in this byte: at bit 2 the mask is 0x30 and the value moves into
                // bits 5 and 4, counted from the least significant.
                byte mask = (byte)(((0xC0)) >> m_bit);

                m_buffer[m_position] = (byte)((vv & ~mask) |
                (valoro << (6 - m_bit))
                );
            }
            else
            {
                //m_bit==7的情况只在位于最后一个字节！！
                //因为程序决定的。
                m_buffer[m_position] = (byte)((vv & 0xFE) | (valoro >> 1));
                // The next byte is made part of the stream first so the second bit is kept.
                m_position++;
                Ensure();
                m_position--;
                // The lower of the two bits goes into the most significant bit of the following
                // byte.
                if (m_position < m_capacity - 1)
                {
                    vv = m_buffer[m_position + 1];
                    m_buffer[m_position + 1] = (byte)((vv & 0x7F) | ((valoro & 1) << 7));
                }
            }
            MovPoint(2);

        }//---------2字节-----------
        public byte R2B()
        {
            // Mirror of W2B: takes the two bits at the cursor, or at bit 7 joins the last bit of
            // this byte with the first bit of the next.
            byte val;
            byte vv = m_buffer[m_position];
            if (m_bit < 7)
            {
                val = (byte)((vv & ((0xC0) >> m_bit)) >> (6 - (m_bit)));
            }
            else
            {
                //m_bit==7的情况只在位于最后一个字节！！
                //因为程序决定的。
                val = (byte)(((uint)(vv & 0x01)) << 1);
                if (m_position < m_capacity - 1)
                {
                    vv = m_buffer[m_position + 1];
                    val = (byte)(val | ((vv & (0x80)) >> 7));
                }
            }
            MovPoint(2);
            return val;
        }
        //----------------8字节-----------
        public void W8B(byte valoro) {
            // Writes a full byte from any bit offset; away from a byte boundary it spans two
            // bytes.
            Ensure();
            if (m_bit == 0)
            {
                m_buffer[m_position] = valoro;

            }
            else
            {
                // Keeps the m_bit bits already written here and fills the rest with the value's
                // top bits: at bit 3, 0xAB puts 0x15 into the low five bits, and its low bits 011
                // go to the top three bits of the next byte.
                uint mask = (uint)(m_buffer[m_position]& (((0xFF)) << (8 - m_bit)));

                m_buffer[m_position]
                     = (byte)(mask | (uint)(valoro >> m_bit));
                m_position++;
                Ensure();
                m_position--;
                if (m_position < m_capacity - 1)
                {
                    // Keeps the lower 8-m_bit bits of the next byte, which may hold data written
                    // earlier.
                    mask = (uint)(m_buffer[m_position + 1] & (((0xFF)) >> (m_bit)));


                    m_buffer[m_position + 1] = (byte)(mask | ((uint)valoro << (8 - m_bit)));

                }
            }
            MovPoint(8);
        }
        public byte R8B()
        {
            uint val;
            byte v= m_buffer[m_position];
            if (m_bit == 0)
            {
                val =v;

            }
            else
            {
                // Shifting left by the bit offset, or-ing in the next byte's top bits and then
                // truncating to a byte puts back together the value that W8B split.
                val= ((uint)v) << m_bit ;
                if (m_position < m_capacity - 1)
                {
                    v = m_buffer[m_position + 1];
                    val = val | ((uint)v) >> (8 - m_bit);

                }
            }
            MovPoint(8);
            return (byte)val;
        }
        public void W16B(ushort v)
        {
            // Low byte first; R16B reads the halves in the same order.
            W8B((byte)((v & 255)));
            W8B((byte)((v >> 8)));
        }
        public ushort R16B()
        {
         ushort i = R8B();
         ushort j = R8B();
         return (ushort)((j << 8) | i);
        }


        public void W32B(UInt32 valoro)
        {
            // Low 16 bits first, matching R32B.
            W16B((ushort)(valoro & 65535u));
            W16B((ushort)(valoro >> 16));


        }
        public UInt32 R32B()
        {
            UInt32 i = R16B();
            UInt32 j = R16B();
            return (j << 16) | i;
        }



        //------------------------------------------------
        /*
         * 0 0
         * 1+[byte]
         * 2+[ushort]
         * 3 256
         * */
        public void WUInt16(ushort v)
        {
            // Because tag 3 covers exactly 256, values from 1 to 256 never need the 16-bit form: 0
            // takes 2 bits, 200 takes 10, 256 takes 2 and 1000 takes 18.
            if (v > 256)
            {
                W2B(2);

                W16B(v);
            }
            else
            if (v == 0)
            {
                W2B(0);
            }
            else if (v == 256)
            {
                W2B(3);
            }
            else
            {
                W2B(1);
                W8B((byte)v);
            }
        }
        public ushort RUInt16() {
            // Must read at the same bit cursor where the tag was written; R2B yields only 0 to 3,
            // and 3 stands for 256.
            byte tp = R2B();
            if (tp == 2) { return R16B(); }
            else if (tp == 1) { return R8B(); }
            else if (tp == 0) {
                return 0; 
            }
            else
            {
                return 256;
            } 
            

        }
        /*
       * 0 0
       * 1+[byte]
       * 2+[ushort]
       * 3+[uint]
       * */
        public void WUInt32(UInt32 v)
        {
            // The size follows the magnitude: 70000 costs 34 bits, 300 costs 18, 5 costs 10 and 0
            // costs 2.
            if (v > 65535u)
            {
                W2B(3);

                W32B(v);
            }
          
            else if (v > 255u)
            {
                W2B(2);
                W16B((ushort)v);
            }
            else
            if (v == 0)
            {
                W2B(0);
            }
            else
            {
                W2B(1);
                W8B((byte)v);
            }
            
        }
        public UInt32 RUInt32()
        {
            byte tp = R2B();
            if (tp == 0)
            {
                return (0);
            }
            if (tp == 1) { 
                return R8B() ; }
            else if (tp == 2)
            {
                return R16B();
            }
            else
            {
                return R32B();
            }
        }


        /// <summary>
        /// 将16位整型数写入到内存流：先写一个正负位，再写压缩后的绝对值。
        /// </summary>
        /// <param name="v"></param>
        public void WInt16(short v)
        {


            // The sign takes one bit, so -5 is a 1 bit followed by the 10-bit form of 5, 11 bits
            // in all.
            if (v < 0)
            {
                WB(1);
                v = (short)(-v);

            }
            else
            {
                WB(0);
            }

            WUInt16((ushort)v);

        }
        public short RInt16()
        {
            byte t = RB();
            // The magnitude is cast back to short before the sign is applied.
            short v = (short)RUInt16();
            if (t == 0) return v;
            else return (short)(-v);
        }
        public void WInt32(int v) {
            if (v < 0)
            {
                WB(1);
                // Same layout as WInt16, a sign bit and then the magnitude through WUInt32, so
                // -300 takes 1 plus 18 bits.
                v = -v;
                
            }
            else
            {
                WB(0);
            }
            

                WUInt32((uint)v);
        
        }//基本上能满足绝大数情况下的需要
        public int RInt32()
        {
            byte t = RB();
            int v = (int)RUInt32();
            if (t == 0) return v;
            else return -v;
        }

        public void WText(string txt)
        {
            if (txt == null || txt.Length == 0)
            {
                WUInt32(0);
            }
            else
            {
                // The length is the Encoding.Default byte count, not the character count, and each
                // byte is bit-packed through W8B, so the text need not start on a byte boundary.
                byte[] bt = Encoding.Default.GetBytes(txt);

                WUInt32((uint)bt.Length);
                foreach (var v in bt) {
                    W8B(v);
                }
            }
        }
        public string RText() { 
            int lg=(int)RUInt32();
            if (lg == 0) { return "";
            }
            // A length that turns negative as an int, or that exceeds the bytes between the cursor
            // and the capacity, throws EndOfStreamException before any allocation.
            CheckLength(lg, m_capacity - m_position);
            byte[] bs = new byte[lg];
            for (int i = 0; i < lg; i++)
            {
                bs[i] = R8B();
            }
            return Encoding.Default.GetString(bs, 0, lg);
        
        }

        public void WFloat(Single v)
        {

            // BitConverter gives the bytes in the machine's byte order, and they are then
            // bit-packed like any other W8B value.
            byte[] bs = BitConverter.GetBytes(v);
            for (int i = 0; i < 4; i++) W8B(bs[i]);


        }
        public Single RFloat()
        {
            byte[] bs = new byte[4];
            for (int i = 0; i < 4; i++) bs[i]= R8B();
            return BitConverter.ToSingle(bs,0);
        }

        public void WDouble(Double v)
        {
            byte[] bs = BitConverter.GetBytes(v);
            for (int i = 0; i < 8; i++) W8B(bs[i]);
        }
        public double RDouble()
        {
            byte[] bs = new byte[8];
            for (int i = 0; i < 8; i++) bs[i] = R8B();
            return BitConverter.ToDouble(bs, 0); ;
            
        }
        public void WBool(bool v)
        {
            WB(v ? (byte)1 : (byte)0);
        }
        public bool RBool()
        {
            byte vv = RB();
            return vv > 0;
        }
        //------------------------------------------------
        /// <summary>
        /// 将字节块写入当前流，并将流的位置提升所写入的字节数。
        /// </summary>
        /// <param name="buffer">要写入当前流的缓冲区。</param>
        /// <param name="offset">buffer 中开始复制的字节偏移量。</param>
        /// <param name="count">写入的字节数。</param>
        public void Write(byte[] buffer, int offset, int count)
        {
            // A byte that is only partly used is closed off: writing resumes at the next byte, and
            // the length moves forward with it.
            if (m_bit > 0) {
                m_bit = 0;
                m_position++;
                m_length++;
            }
            int num = m_position + count;
            // If position plus count overflows int, the write is silently skipped.
            if (num < 0)
            {
                return;
            }
            if (num > m_length)
            {
                // The region from the old length up to the new end is zeroed unless EnsureCapacity
                // has just allocated a new, already zeroed array.
                bool bl = m_position > m_length;
                if (num > m_capacity && EnsureCapacity(num))
                {
                    bl = false;
                }
                if (bl)
                {
                    Array.Clear(m_buffer, m_length, num - m_length);
                }
                m_length = num;
            }
            //争取将大于8个的写完各百分比。--速度快--特别是文件IO。
            if (count <= 8 && buffer != m_buffer)
            {
                for (int i = count; --i >= 0; )
                {
                    m_buffer[m_position + i] = buffer[offset + i];
                }
            }
            else
            {
                // Buffer.BlockCopy handles counts above 8 and any copy whose source is this
                // stream's own array.
                Buffer.BlockCopy(buffer, offset, m_buffer, m_position, count);
            }
            m_position = num;
        }
        /// <summary>
        /// 从当前流中读取字节块并将该数据写入 buffer。
        /// </summary>
        /// <returns>返回读入缓冲区中的字节数。如果当前可用的字节少于请求的字节，则此数可能小于请求的字节数。参数无效时返回 0。</returns>
        /// <param name="buffer">接收数据的字节数组。</param>
        /// <param name="offset">buffer 中开始写入的字节偏移量。</param>
        /// <param name="count">最大读取字节数。</param>
        public int Read(byte[] buffer, int offset, int count)
        {
            // Moves to the next byte like Write does, but does not extend the length.
            if (m_bit > 0)
            {
                m_bit = 0;
                m_position++;
            }
            if (buffer == null || count < 0 || buffer.Length - offset < count)
            {
                return 0;
            }
            // Returns fewer bytes than asked when the data runs out: 3 used bytes left and a count
            // of 8 give 3.
            int num = m_length - m_position;
            if (num > count)
            {
                num = count;
            }
            if (num <= 0)
            {
                return 0;
            }
            if (num <= 8)
            {
                for (int j = num; --j >= 0; )
                {
                    buffer[offset + j] = m_buffer[m_position + j];
                }
            }
            else
            {
                Buffer.BlockCopy(m_buffer, m_position, buffer, offset, num);
            }
            m_position += num;
            return num;
        }
        /// <summary>
        /// 将一个字节写入到流的当前位置，将 1 添加到现有位置的值。
        /// </summary>
        /// <param name="value">要写入到流的字节数据。</param>
        public void WriteByte(byte value)
        {
            // Same alignment as Write; Ensure then extends the length to cover the target byte.
            if (m_bit > 0)
            {
                m_bit = 0;
                m_position++;
                m_length++;
            }
            Ensure();
                m_buffer[m_position++] = value;
            
        }
        public byte ReadByte()
        {
            if (m_bit > 0)
            {
                m_bit = 0;
                m_position++;
            }
            return m_buffer[m_position++];
            
        }


        /// <summary>
        /// The fixed-width forms use BitConverter in machine byte order and stay byte-aligned,
        /// unlike the bit-packed W and R forms.
        /// </summary>
        public void WriteInt16(short i) {

            Write(BitConverter.GetBytes(i), 0, 2);
        }
        public void WriteUInt16(ushort i)
        {

            Write(BitConverter.GetBytes(i), 0, 2);
        }
        public void WriteInt32(int i)
        {
           Write(BitConverter.GetBytes(i), 0, 4);
        }
        public void WriteInt64(long i)
        {
          Write(BitConverter.GetBytes(i), 0, 8);
        }
        public void WriteDouble(double i) { Write(BitConverter.GetBytes((double)i), 0, 8); }
        public void WriteFloat(float i) { Write(BitConverter.GetBytes((float)i), 0, 4); }
        public void WriteBool(bool i) { WriteByte(i ? (byte)1 : (byte)0); }
        public Int16 ReadInt16() {
             // Bytes that Read cannot supply stay zero, so a short stream yields a partial value
             // instead of an error.
             byte[]  bs = new byte[2];
            Read(bs,0,2);
            return BitConverter.ToInt16(bs, 0);
        }


        /// <summary>
        /// 读取U16
        /// </summary>
        /// <returns></returns>
        public UInt16 ReadUInt16()
        {
            byte[]  bs = new byte[2];
            Read(bs, 0, 2);
            return BitConverter.ToUInt16(bs, 0);
        }
        public Int32 ReadInt32()
        {
            byte[]  bs = new byte[4];
            Read(bs, 0, 4);
            return BitConverter.ToInt32(bs, 0);
        }
        public Int64 ReadInt64()
        {
            byte[]  bs = new byte[8];
            Read(bs, 0, 8);
            return BitConverter.ToInt64(bs, 0);
        }
        public Double ReadDouble()
        {
            byte[]  bs = new byte[8];
            Read(bs, 0, 8);
            return BitConverter.ToDouble(bs, 0);
        }
        public Single ReadFloat()
        {
            byte[]  bs = new byte[4];
            Read(bs, 0, 4);
            return BitConverter.ToSingle(bs, 0);
        }

        public bool ReadBool()
        {
            // Only 1 counts as true here, whereas RBool accepts any nonzero bit.
            return ReadByte() == 1;
        }
        



    //========================================================
    //      以下代码是最快的。------------------------------------------------
    //========================================================
        public void WriteText(string s)
        {
            // Null and empty both write a zero length and read back as an empty string.
            if (s == null || s.Length == 0)
            {
                WriteInt32(0);
                return;
            }
            byte[] bt = Encoding.Default.GetBytes(s);
            WriteInt32(bt.Length);//*****写入字节长度放上前面
            Write(bt, 0, bt.Length);//&& 流的Positon位置在bt末尾//*****写入字符串本身
        }
        public String ReadText()
        {
            // The prefix is checked against the used bytes left after the cursor, so a length
            // beyond them throws EndOfStreamException.
            Int32 lg= ReadInt32();
            if (lg == 0) return "";
            CheckLength(lg, m_length - m_position);
            byte[] bs = new byte[lg];

            Read(bs, 0, lg);
            return Encoding.Default.GetString(bs, 0, lg);

        }
        public void WriteText2(string s) {
            if (string.IsNullOrEmpty(s))
            {
                WriteInt32(0);
                return;
            }
            byte[] bt = Encoding.Default.GetBytes(s);
            byte v;
            for (int i = 0; i < bt.Length; i++)
            {
                v = bt[i];
                // Swaps the two nibbles of each byte, so 0x4A becomes 0xA4; ReadText2 swaps them
                // back, and the length prefix is written unswapped.
                bt[i] = (byte)((v >> 4) | (v << 4));
            }

            byte[] bt3 =bt ;

            WriteInt32(bt3.Length);//*****写入字节长度放上前面
            Write(bt3, 0, bt3.Length);//&& 流的Positon位置在bt末尾//*****写入字符串本身
        }
        public string ReadText2()
        {
            Int32 lg= ReadInt32();
            if (lg == 0) return "";
            CheckLength(lg, m_length - m_position);
            byte[] bs = new byte[lg];
            byte v;
            for (int i = 0; i < lg; i++)
            {
                v = ReadByte();
                // The int shift keeps extra high bits until the byte cast drops them, which
                // restores the original nibble order.
                bs[i] = (byte)((v << 4) | (v >> 4))   ;
            }

            return Encoding.Default.GetString(bs, 0, lg);

        }
        public void WriteByteArray(byte[] bs)
        {
            // Null and empty both become length 0, and ReadByteArray returns null for that length,
            // so an empty array comes back as null.
            if (bs == null || bs.Length == 0)
            {
                WriteInt32(0);
                return;
            }
            WriteInt32(bs.Length);//*****写入字节长度放上前面
            Write(bs, 0, bs.Length);
        }
        public byte[] ReadByteArray()
        {
            Int32 lg = ReadInt32();
            if (lg == 0) return null;
            CheckLength(lg, m_length - m_position);
            byte[] bs = new byte[lg];

         
            Read(bs, 0, lg);
            return  bs;

        }

        void CheckLength(int lg, int available)
        {
            if (lg < 0 || lg > available)
            {
                throw new EndOfStreamException();
            }
        }

        /// <summary>
        /// A new array holding only the used bytes, without the spare capacity.
        /// </summary>
        public byte[] ToArray() {
            byte[] bs = new byte[m_length];
            Buffer.BlockCopy(m_buffer, 0, bs, 0, m_length);
            return bs;
        }
        //========会比较慢一点@======
        /// <summary>
        /// 注意：0无法区分
        /// </summary>
        /// <param name="s"></param>
        [Obsolete]
        public void WriteTextJ(string s)
        {

            // Writes the raw bytes followed by a single zero byte as terminator, with no length
            // prefix.
            if (s != null && s.Length > 0)
            {
                byte[] bt = Encoding.Default.GetBytes(s);
                Write(bt, 0, bt.Length);//&& 流的Positon位置在bt末尾//*****写入字符串本身
                
            }
            WriteByte(0);
        }
        [Obsolete]
        public string ReadTextJ()
        {
            if (m_bit > 0)
            {
                m_bit = 0;
                m_position++;
            }
            // Find0 counts the bytes from the cursor up to the first zero; the terminator is then
            // skipped through Position, which also clears the bit offset.
            int bl =  Find0();
            if (bl == 0) { Position += 1; return ""; }
            byte[] bs = new byte[bl];
            Read(bs, 0, bl);
            Position += 1;
            return Encoding.Default.GetString(bs, 0, bl);
        }
        /// <summary>
        /// Scans the backing array itself, without stopping at the used length.
        /// </summary>
        int Find0() {
            int lg = 0;
            int start = m_position;
            while (true)
            {
                if (m_buffer[start++] != 0)
                {
                    lg++;
                }
                else break;
            }
            return lg;
        }
    }

}
