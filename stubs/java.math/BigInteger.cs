// Stand-in for java.math.BigInteger from IKVM's Java class library, which NuGet does not serve
// here: only the members that JavaBigInt calls, each handing its work on to
// System.Numerics.BigInteger.
namespace java.math {
    using System;
    using NBig = System.Numerics.BigInteger;

    public class BigInteger {
        private const string Digits = "0123456789abcdefghijklmnopqrstuvwxyz";
        private readonly NBig _value;

        private BigInteger(NBig value) {
            _value = value;
        }

        public BigInteger(String val) : this(val, 10) {
        }

        /// <summary>
        /// Reads an optional sign and then digits of the radix as a magnitude, so "80" in radix 16
        /// is 128, not negative.
        /// </summary>
        public BigInteger(String val, int radix) {
            bool negative = val.StartsWith("-");
            string digits = negative || val.StartsWith("+") ? val.Substring(1) : val;
            if (digits.Length == 0) throw new FormatException("Zero length BigInteger");
            foreach (char c in digits) {
                int digit = Digits.IndexOf(Char.ToLowerInvariant(c));
                if (digit < 0 || digit >= radix) throw new FormatException("For input string: \"" + val + "\"");
                _value = _value * radix + digit;
            }
            if (negative) _value = -_value;
        }

        public override String ToString() {
            return toString(10);
        }

        /// <summary>Lower-case digits with no leading zeros and a '-' for a negative value.</summary>
        public String toString(int radix) {
            if (_value.IsZero) return "0";
            var text = new System.Text.StringBuilder();
            NBig rest = NBig.Abs(_value);
            while (!rest.IsZero) {
                text.Insert(0, Digits[(int)(rest % radix)]);
                rest /= radix;
            }
            if (_value.Sign < 0) text.Insert(0, '-');
            return text.ToString();
        }

        /// <summary>Two's complement, big-endian, in the fewest bytes.</summary>
        public sbyte[] toByteArray() {
            byte[] little = _value.ToByteArray();
            sbyte[] big = new sbyte[little.Length];
            for (int i = 0; i < little.Length; i++) big[i] = unchecked((sbyte)little[little.Length - 1 - i]);
            return big;
        }

        public BigInteger pow(int exponent) {
            return new BigInteger(NBig.Pow(_value, exponent));
        }

        public BigInteger subtract(BigInteger val) {
            return new BigInteger(_value - val._value);
        }

        /// <summary>Never negative; a modulus that is not positive throws.</summary>
        public BigInteger mod(BigInteger m) {
            if (m._value.Sign <= 0) throw new ArithmeticException("BigInteger: modulus not positive");
            NBig r = NBig.Remainder(_value, m._value);
            return new BigInteger(r.Sign < 0 ? r + m._value : r);
        }

        /// <summary>The extended Euclidean algorithm; no inverse exists when the gcd is not 1.</summary>
        public BigInteger modInverse(BigInteger m) {
            NBig a = mod(m)._value, b = m._value, x = NBig.One, y = NBig.Zero;
            while (!b.IsZero) {
                NBig q = NBig.Divide(a, b), t = a - q * b;
                a = b;
                b = t;
                t = x - q * y;
                x = y;
                y = t;
            }
            if (!a.IsOne) throw new ArithmeticException("BigInteger not invertible.");
            return new BigInteger(x).mod(m);
        }
    }
}
