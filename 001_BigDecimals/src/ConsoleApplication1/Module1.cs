/*
 * Fixed-point decimal arithmetic on arbitrary-size integers, with a console entry point that
 * exercises it. Each BigDecimal holds an unscaled BigInteger and a count of digits after the
 * point, so its value is mN divided by 10 to the power mDP. The public operators first bring both
 * operands to the larger digit count by appending zeros to the digit string of the one with fewer
 * places. They then hand the pair to a matching OP_ helper that combines the unscaled integers.
 * ToString reverses the scaling by inserting the point into the digit string.
 */
using System;
using System.Numerics;
using Microsoft.VisualBasic;

namespace ConsoleApplication1
{
    static class Module1
    {
        [STAThread]
        public static void Main()
        {
            BigDecimal one = BigDecimal.One();
            BigDecimal three = one + one + one;
            // Subtracting MinusOne adds one, so five is 3 + 1 + 1 = 5.
            BigDecimal five = three + one - (BigDecimal.MinusOne());
            BigDecimal pointOne = BigDecimal.PointOne();
            // pointOne has one place and five none, so five is rescaled to 50 at one place and the
            // result is 1 - 50 = -49 with one place, printed as "-4.9".
            BigDecimal subtracted = pointOne - five;
            Console.WriteLine(subtracted);

            // In either order five becomes 50 at one place, then the unscaled values multiply and
            // the places add, giving 50 with two places, which prints as "0.50".
            BigDecimal Multiplied1 = five * pointOne;
            BigDecimal Multiplied2 = pointOne * five;
        }
    }

    public class BigDecimal
    {
        /// <summary>
        /// Unscaled digits, carrying the sign of the whole value.
        /// </summary>
        protected internal BigInteger mN;
        /// <summary>
        /// Digits after the point; 0 means the value is an integer.
        /// </summary>
        protected internal int mDP;

        public BigDecimal()
        {
            mN = 0;
            mDP = 0;
        }

        public static BigDecimal CreateNew()
        {
            return new BigDecimal();
        }

        /// <summary>
        /// Expects both operands to already share one place count, so only the unscaled integers
        /// are added and X's count is kept.
        /// </summary>
        protected internal static BigDecimal OP_Add(BigDecimal X, BigDecimal Y)
        {
            var mbigdecimal = new BigDecimal();
            mbigdecimal.mDP = X.mDP;
            mbigdecimal.mN = X.mN + Y.mN;
        
            return mbigdecimal;
        }

        public static BigDecimal operator +(BigDecimal X, BigDecimal Y)
        {
            var CompareInt = X.mDP.CompareTo(Y.mDP);
            if (CompareInt == 0)
            {
                // same decimal points
                var mbigdecimal = new BigDecimal();
                mbigdecimal.mDP = X.mDP;
                mbigdecimal.mN = X.mN + Y.mN;
        
                return mbigdecimal;
            }
            else if (CompareInt < 0)
            {
                // y is larger
                var mbigdecimal = new BigDecimal();
                // Appending Y.mDP - X.mDP zeros multiplies X's digits by a power of ten, so with
                // the places raised to Y's the value is unchanged; for example 5 at 0 places
                // becomes 50 at 1. The sign stays in front of the string, so negatives scale the
                // same way.
                mbigdecimal.mN = BigInteger.Parse(X.mN.ToString() + new string('0', Y.mDP - X.mDP));
                mbigdecimal.mDP = Y.mDP;
        
                return OP_Add(mbigdecimal, Y);
            }
            else
            {
                // x is larger
                var mbigdecimal = new BigDecimal();
                mbigdecimal.mN = BigInteger.Parse(Y.mN.ToString() + new string('0', X.mDP - Y.mDP));
                mbigdecimal.mDP = Y.mDP;
        
                return OP_Add(X, mbigdecimal);
            }
        }

        protected internal static BigDecimal OP_Mul(BigDecimal X, BigDecimal Y)
        {
            var mbigdecimal = new BigDecimal();
            // Places add under multiplication: 1 at one place (0.1) times 1 at one place is 1 at
            // two places, 0.01.
            mbigdecimal.mDP = X.mDP + Y.mDP;
            mbigdecimal.mN = X.mN * Y.mN;
        
            return mbigdecimal;
        }

        public static BigDecimal operator *(BigDecimal X, BigDecimal Y)
        {
            // Both operands are aligned to the larger place count as in addition, which keeps each
            // value but makes the product carry the sum of the aligned counts, so trailing zeros
            // can appear.
            var CompareInt = X.mDP.CompareTo(Y.mDP);
            if (CompareInt == 0)
            {
                // same decimal points
                var mbigdecimal = new BigDecimal();
                mbigdecimal.mDP = X.mDP + Y.mDP;
                mbigdecimal.mN = X.mN * Y.mN;
        
                return mbigdecimal;
            }
            else if (CompareInt < 0)
            {
                // y is larger
                var mbigdecimal = new BigDecimal();
                mbigdecimal.mN = BigInteger.Parse(X.mN.ToString() + new string('0', Y.mDP - X.mDP));
                mbigdecimal.mDP = Y.mDP;
        
                return OP_Mul(mbigdecimal, Y);
            }
            else
            {
                // x is larger
                var mbigdecimal = new BigDecimal();
                mbigdecimal.mN = BigInteger.Parse(Y.mN.ToString() + new string('0', X.mDP - Y.mDP));
                mbigdecimal.mDP = X.mDP;
        
                return OP_Mul(X, mbigdecimal);
            }
        }

        /// <summary>
        /// Like OP_Add, this expects equal place counts and keeps X's.
        /// </summary>
        protected internal static BigDecimal OP_Sub(BigDecimal X, BigDecimal Y)
        {
            var mbigdecimal = new BigDecimal();
            mbigdecimal.mDP = X.mDP;
            mbigdecimal.mN = X.mN - Y.mN;
        
            return mbigdecimal;
        }

        public static BigDecimal operator -(BigDecimal X, BigDecimal Y)
        {
            var CompareInt = X.mDP.CompareTo(Y.mDP);
            if (CompareInt == 0)
            {
                // same decimal points
                var mbigdecimal = new BigDecimal();
                mbigdecimal.mDP = X.mDP;
                mbigdecimal.mN = X.mN - Y.mN;
        
                return mbigdecimal;
            }
            else if (CompareInt < 0)
            {
                // y is larger
                var mbigdecimal = new BigDecimal();
                mbigdecimal.mN = BigInteger.Parse(X.mN.ToString() + new string('0', Y.mDP - X.mDP));
                mbigdecimal.mDP = Y.mDP;
        
                return OP_Sub(mbigdecimal, Y);
            }
            else
            {
                // x is larger
                var mbigdecimal = new BigDecimal();
                mbigdecimal.mN = BigInteger.Parse(Y.mN.ToString() + new string('0', X.mDP - Y.mDP));
                mbigdecimal.mDP = Y.mDP;
        
                return OP_Sub(X, mbigdecimal);
            }
        }

        public override string ToString()
        {
            int Dot;
            var NStr = BigInteger.Abs(mN).ToString();
            // Dot is where the point falls, counted from the left of the unsigned digits; zero or
            // negative means the magnitude is below one.
            Dot = NStr.Length - mDP;
            if (mDP != 0)
            {
                // The sign goes first. When every digit sits after the point, "0." and -Dot zeros
                // are prepended. For example, mN 1 with mDP 2 gives Dot -1, so "0.01".
                return (mN.Sign < 0 ? "-" : "") + (Dot <= 0 ? "0." + new string('0', -Dot) + NStr : NStr.Insert(Dot, "."));
            }
            else
            {
                // With no places the integer prints as is, sign included.
                return mN.ToString();
            }
        }

        // Prevent creation of this object with these...
        private BigDecimal(BigInteger N, int DP = 0)
        {
            // Being private, this constructor is reachable only inside the class; DP defaults to
            // 0, so One and MinusOne are integers.
            mN = N;
            mDP = DP;
        }

        public static BigDecimal Zero()
        {
            return new BigDecimal();
        }

        public static BigDecimal One()
        {
            return new BigDecimal(BigInteger.Parse("1"));
        }

        public static BigDecimal MinusOne()
        {
            return new BigDecimal(BigInteger.Parse("-1"));
        }

        public static BigDecimal PointOne()
        {
            // Unscaled 1 with one place, which is the value 0.1.
            return new BigDecimal(BigInteger.Parse("1"), 1);
        }
    }

}
