/*
 * Checks JavaBigInt with xUnit facts that build values from hex strings and compare hex, decimal
 * or byte output: an inverse modulo 2^32, a negative difference reduced to a non-negative residue,
 * the exceptions for a missing inverse and a zero modulus, and the bytes of positive and negative
 * values.
 */
namespace BigInt.Tests {
    using System;
    using Xunit;

    public class JavaBigIntTests {
        [Fact]
        public void InverseOfThreeModTwoToThe32() {
            JavaBigInt modulus = new JavaBigInt("2", 16).Pow(32);
            // 3 × 0xaaaaaaab is 0x200000001, which is 1 modulo 2^32.
            Assert.Equal("aaaaaaab", new JavaBigInt("3", 16).modInverse(modulus).ToHexString());
        }

        [Fact]
        public void ModIsNeverNegative() {
            JavaBigInt difference = new JavaBigInt("3", 16).Subtract(new JavaBigInt("a", 16));
            Assert.Equal("-7", difference.ToHexString());
            Assert.Equal("3", difference.mod(new JavaBigInt("5", 16)).ToHexString());
        }

        [Fact]
        public void ModInverseWithoutInverseThrows() {
            // 6 and 9 share the factor 3, so no inverse exists.
            Assert.Throws<ArithmeticException>(() => new JavaBigInt("6", 16).modInverse(new JavaBigInt("9", 16)));
            Assert.Throws<ArithmeticException>(() => new JavaBigInt("3", 16).mod(new JavaBigInt("0", 16)));
        }

        [Fact]
        public void HexWithHighFirstDigitIsPositiveAndKeepsItsSignByte() {
            JavaBigInt value = new JavaBigInt("80", 16);
            Assert.Equal("128", value.ToString());
            Assert.Equal(new sbyte[] { 0, -128 }, value.Tobytes());
            Assert.Equal(new sbyte[] { -1 }, new JavaBigInt("-1", 16).Tobytes());
        }
    }
}
