/*
 * Wraps a java.math BigInteger for parsing, formatting and arithmetic; each arithmetic method
 * returns a new wrapper around the BigInteger result and leaves the receiver and argument
 * unchanged.
 */
namespace BigInt {
    using System;
    using java.math;

    public class JavaBigInt {
        public  BigInteger _bigInt;

        public JavaBigInt() {
            this._bigInt = new BigInteger("0");
        }

        public JavaBigInt(String _strValue, int _radix) {
            this._bigInt = new BigInteger(_strValue, _radix);
        }

        public override String ToString() {
            return _bigInt.ToString();
        }

        public virtual String ToHexString() {
            return _bigInt.toString(16);
        }

        /// <summary>
        /// Big-endian two's complement with room for a sign bit, so 255 yields two bytes, 0 and -1.
        /// </summary>
        public virtual sbyte[] Tobytes() {
            return _bigInt.toByteArray();
        }

        public virtual JavaBigInt Pow(int _exp) {
            JavaBigInt _ret = new JavaBigInt();
            _ret._bigInt = _bigInt.pow(_exp);
            return _ret;
        }

        public virtual JavaBigInt Subtract(JavaBigInt _val) {
            JavaBigInt _ret = new JavaBigInt();
            _ret._bigInt = _bigInt.subtract(_val._bigInt);
            return _ret;
        }

        /// <summary>
        /// The result lies in 0..m-1 even for a negative receiver; m must be positive.
        /// </summary>
        public virtual JavaBigInt mod(JavaBigInt _m) {
            JavaBigInt _ret = new JavaBigInt();
            _ret._bigInt = _bigInt.mod(_m._bigInt);
            return _ret;
        }

        /// <summary>
        /// Throws when m is not positive or the value shares a factor with m.
        /// </summary>
        public virtual JavaBigInt modInverse(JavaBigInt _m) {
            JavaBigInt _ret = new JavaBigInt();
            _ret._bigInt = _bigInt.modInverse(_m._bigInt);
            return _ret;
        }
    }
}
