/*
 * Implements a growable in-memory byte buffer that tracks a position, a used length and an
 * allocated capacity. Write and WriteByte extend the length past the position and grow the array
 * through EnsureCapacity and the private Capacity setter. Read and ReadByte consume bytes up to
 * the length. Reads and writes share one position, so Position must be reset before reading back
 * data just written. The export methods copy or encode only the first Length bytes.
 */
using System;
using System.Linq;
using System.Text;

namespace Snow
{
    public class SnowMemoryStream
    {
        private byte[] _buffer;
        private int _length;
        private int _position;
        private int _capacity;//缓冲区可以使用的最大长度是多少

        /// <summary>
        /// Adopts bs directly rather than copying it, so writes that fit within its length change
        /// the caller's array. A null or empty bs keeps the default 256-byte buffer.
        /// </summary>
        public SnowMemoryStream(byte[] bs)
            : this()
        {
            if (bs != null && bs.Length > 0)
            {
                _buffer = bs;
                _length = _buffer.Length;
                _capacity = _buffer.Length;
            }
        }
        public SnowMemoryStream()
        {
            _buffer = new byte[256];
            _length = 0;
            _position = 0;
            _capacity = 256;
        }

        public int Length
        {
            get
            {
                return _length;
            }
        }
        public int Position
        {
            get
            {
                return _position;
            }
            set
            {
                // Negative values are ignored. A position beyond Length is accepted, and a later
                // Write extends Length to cover the gap.
                if (value < 0 || value > int.MaxValue)
                    return;
                _position = value;
            }
        }

        /// <summary>
        /// Counts bytes from Position up to, but not including, the next zero byte, without moving
        /// Position. It scans the array past Length and throws if no zero remains before the
        /// array's end. Bytes 65 66 0 at Position give 2.
        /// </summary>
        protected int Find0()
        {
            int i = 0, j = _position;
            while (true)
            {
                byte c = _buffer[j];
                j++;
                if (c == 0)
                {
                    break;
                }
                i++;
            }
            return i;
        }
        private int Capacity
        {
            get
            {
                return _capacity;
            }
            // Ignores sizes below Length or equal to the current capacity. Otherwise it allocates
            // a new array and copies only the used Length bytes into it.
            set
            {
                byte[] T_Var0 = null;
                if (value < Length)
                    return;
                if (value == _capacity)
                    return;
                if (value > 0)
                {
                    T_Var0 = new Byte[value];
                    if (_length > 0)
                    {
                        Buffer.BlockCopy(_buffer, 0, T_Var0, 0, _length);
                    }
                    _buffer = T_Var0;
                }
                else
                {
                    _buffer = null;
                }
                _capacity = value;
            }
        }

        /// <summary>
        /// Returns false when value already fits. Otherwise the new size is the largest of value,
        /// 256 and twice the capacity, clamped once doubling would pass 2147483590. With capacity
        /// 256, a need of 300 gives 512 and a need of 1200 gives 1200.
        /// </summary>
        private bool EnsureCapacity(int value)
        {
            if (value < 0 || value <= _capacity)
            {
                return false;
            }
            int tLen = value;
            if (tLen < 256)
            {
                tLen = 256;
            }
            if (tLen < _capacity * 2)
            {
                tLen = _capacity * 2;
            }
            if (_capacity * 2 > 2147483590)
            {
                tLen = ((value <= 2147483590) ? 2147483590 : value);
            }
            Capacity = tLen;
            return true;
        }

        public void Write(byte[] buffer, int offset, int count)
        {
            int tLen = _position + count;
            // A negative sum means position + count overflowed int, and the write is dropped.
            if (tLen < 0)
                return;
            if (tLen > _length)
            {
                if (tLen > _capacity)
                {
                    EnsureCapacity(tLen);
                }
                _length = tLen;
            }
            // Copies of up to 8 bytes go byte by byte from the end. Larger copies, and any copy
            // from the stream's own array, use Buffer.BlockCopy.
            if (count <= 8 && buffer != _buffer)
            {
                int pos = count;
                while (true)
                {
                    pos--;
                    if (pos < 0)
                        break;
                    _buffer[_position + pos] = buffer[offset + pos];
                }
            }
            else
            {
                Buffer.BlockCopy(buffer, offset, _buffer, _position, count);
            }
            _position = tLen;
        }
        public int Read(byte[] buffer, int offset, int count)
        {
            int n;
            int i;
            if (buffer == null || count < 0 || buffer.Length - offset < count)
            {
                return 0;
            }
            // Copies min(count, Length - Position) bytes. At Length 10, Position 7 and count 5, 3
            // bytes are read and Position becomes 10.
            n = _length - _position;
            if (n > count)
            {
                n = count;
            }
            if (n <= 0)
            {
                return 0;
            }
            if (n <= 8)
            {
                i = n;
                while (true)
                {
                    i = i - 1;
                    if (i < 0)
                        break;
                    buffer[offset + i] = _buffer[_position + i];
                }
            }
            else
            {
                Buffer.BlockCopy(_buffer, _position, buffer, offset, n);
            }
            _position = _position + n;
            return n;
        }
        public int ReadByte()
        {
            if (_position >= _length)
            {
                return -1;
            }
            var nPos = _position;
            _position = nPos + 1;
            return _buffer[nPos];
        }
        public void WriteByte(byte value)
        {
            // Writing at or past the end sets Length to Position + 1, growing the array first when
            // needed.
            if (_position >= _length)
            {
                int tLen = _position + 1;
                if (tLen >= _capacity)
                {
                    EnsureCapacity(tLen);
                }
                _length = tLen;
            }
            var n = _position;
            _position = n + 1;
            _buffer[n] = value;
        }
        /// <summary>
        /// GetBuffer and ToArray both return a fresh copy of the used bytes, not the internal
        /// array.
        /// </summary>
        public byte[] GetBuffer()
        {
            byte[] r = null;
            r = new byte[_length];
            Buffer.BlockCopy(_buffer, 0, r, 0, _length);
            return r;
        }
        public byte[] ToArray()
        {
            byte[] r = null;
            r = new byte[_length];
            Buffer.BlockCopy(_buffer, 0, r, 0, _length);
            return r;
        }
        public string DataString()
        {
            if (_length == 0)
            {
                return "";
            }
            return Convert.ToBase64String(_buffer, 0, _length);
        }
        /// <summary>
        /// Maps each byte b to the character b + 21000, one char per byte, so byte 0 becomes char
        /// 21000 and byte 255 becomes 21255.
        /// </summary>
        public string DataString2()
        {
            int i;
            StringBuilder r = null;
            if (_length == 0)
            {
                return "";
            }
            r = new StringBuilder(_length);
            i = 0;
            while (i < _length)
            {
                r.Append((char)(_buffer[i] + 21000));
                i++;
            }
            return r.ToString();
        }
        public void WriteTo(System.IO.FileStream stream)
        {
            if (stream == null || _length == 0)
                return;
            stream.Write(_buffer, 0, _length);
        }
        /// <summary>
        /// Writes at the target's own current position and advances it. An empty source still calls
        /// Write, with count 0.
        /// </summary>
        public void WriteTo(SnowMemoryStream stream)
        {
            if (stream == null)
                return;
            stream.Write(_buffer, 0, _length);
        }
        public void Close()
        {
        }
        public void SaveFile(string path)
        {
            System.IO.FileStream f = null;
            f = new System.IO.FileStream(path, System.IO.FileMode.Create);
            f.Write(_buffer, 0, _length);
            f.Close();
        }
    }
}
