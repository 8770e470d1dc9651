/*
 * A complex number held as two doubles, with arithmetic operators, named static methods that
 * repeat the same formulas, a conjugate, a principal square root and custom serialization. Mixing
 * a double with a complex changes only the real part. GetObjectData writes the keys "Real" and
 * "Imag", and the private constructor reads the same keys back, so both must be renamed together.
 */
using System;

namespace Zenvatra.MatrixLibrary
{
	[Serializable, System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Auto)]
	public partial struct complex : System.Runtime.Serialization.ISerializable
	{
		public double Real;
		public double Imag;

		/// <summary>
		/// Sqrt returns Zero for the origin.
		/// </summary>
		public static readonly complex Zero = new complex(0, 0);
		public static readonly complex One = new complex(1, 0);

		public complex(double real)
		{
			Real = real;
			Imag = 0;
		}

		public complex(double real, double imag)
		{
			Real = real;
			Imag = imag;
		}

		/// <summary>
		/// The float values are widened to double, so the stored parts are the float values
		/// exactly.
		/// </summary>
		public complex(float real)
		{
			Real = real;
			Imag = 0;
		}

		public complex(float real, float imag)
		{
			Real = real;
			Imag = imag;
		}

		public static complex operator +(double a, complex b)
		{
			return new complex(b.Real + a, b.Imag);
		}

		public static complex operator +(complex a, double b)
		{
			return new complex(a.Real + b, a.Imag);
		}

		public static complex operator +(complex a, complex b)
		{
			return new complex(a.Real + b.Real, a.Imag + b.Imag);
		}

		/// <summary>
		/// The double has no imaginary part, so only b's imaginary part is negated: 5 - (2+3i) =
		/// 3-3i.
		/// </summary>
		public static complex operator -(double a, complex b)
		{
			return new complex(a - b.Real, -b.Imag);
		}

		public static complex operator -(complex a, double b)
		{
			return new complex(a.Real - b, a.Imag);
		}

		public static complex operator -(complex a, complex b)
		{
			return new complex(a.Real - b.Real, a.Imag - b.Imag);
		}

		public static complex operator *(double a, complex b)
		{
			return new complex(b.Real * a, b.Imag * a);
		}

		public static complex operator *(complex a, double b)
		{
			return new complex(a.Real * b, a.Imag * b);
		}

		public static complex operator *(complex a, complex b)
		{
			// (a+bi)(c+di) = (ac-bd) + (ad+bc)i. For example, (1+2i)(3+4i) = (3-8) + (4+6)i =
			// -5+10i.
			return new complex(a.Real * b.Real - a.Imag * b.Imag, b.Imag * a.Real + a.Imag * b.Real);
		}

		public static complex operator /(complex a, double b)
		{
			// Both parts are divided by b. A b of zero follows IEEE rules and gives infinities or
			// NaN.
			return new complex(a.Real / b, a.Imag / b);
		}

		public static complex operator +(complex a)
		{
			return a;
		}

		public static complex operator -(complex a)
		{
			return new complex(-a.Real, -a.Imag);
		}

		public static implicit operator complex(double a)
		{
			return new complex(a, 0);
		}

		/// <summary>
		/// Compares exactly, with no tolerance. A NaN part makes == false and != true.
		/// </summary>
		public static bool operator ==(complex a, complex b)
		{
			return a.Real == b.Real && a.Imag == b.Imag;
		}

		public static bool operator !=(complex a, complex b)
		{
			return !(a.Real == b.Real && a.Imag == b.Imag);
		}


		#region Explicitly defined operations

		public static complex Add(complex a, double b)
		{
			return new complex(a.Real + b, a.Imag);
		}

		public static complex Add(complex a, complex b)
		{
			return new complex(a.Real + b.Real, a.Imag + b.Imag);
		}

		public static complex Subtract(double a, complex b)
		{
			return new complex(a - b.Real, -b.Imag);
		}

		public static complex Subtract(complex a, double b)
		{
			return new complex(a.Real - b, a.Imag);
		}

		public static complex Subtract(complex a, complex b)
		{
			return new complex(a.Real - b.Real, a.Imag - b.Imag);
		}

		public static complex Multiply(complex a, double b)
		{
			return new complex(a.Real * b, a.Imag * b);
		}

		public static complex Multiply(complex a, complex b)
		{
			return new complex(a.Real * b.Real - a.Imag * b.Imag, b.Imag * a.Real + a.Imag * b.Real);
		}

		public static complex Divide(complex a, double b)
		{
			return new complex(a.Real / b, a.Imag / b);
		}

		public static complex Negate(complex a)
		{
			return new complex(-a.Real, -a.Imag);
		}

		public static complex FromDouble(double a)
		{
			return new complex(a, 0);
		}

		#endregion

		public complex Conjugate()
		{
			return new complex(Real, -Imag);
		}

		public complex Sqrt()
		{
			// Without this check q would be 0, and Imag/(q*2) would give NaN.
			if(Real == 0 && Imag == 0)
				return Zero;

			// Both branches compute q = sqrt((|Real| + |z|)/2). Dividing by the larger magnitude
			// keeps w at 1 or below, so squaring does not overflow. For 3+4i: w = 0.75, q =
			// sqrt((1.25+0.75)/2)*sqrt(4) = 2.
			double w,q, t;
			double a = Math.Abs(Real);
			t = Math.Abs(Imag);

			if (a >= t)
				{
					w = t/a;
					q = (Math.Sqrt(w*w + 1)+1) * 0.5;
					q = Math.Sqrt(q) * Math.Sqrt(a);
				}
				else
				{
					w = a/t;
					q = (Math.Sqrt(w*w + 1)+w) * 0.5;
					q = Math.Sqrt(q) * Math.Sqrt(t);
				}
			
			// This picks the principal root, whose real part is never negative. 3+4i gives (2,
			// 4/4) = 2+i. -4 gives q = 2 and (0, 2) = 2i. When Imag < 0, the signs are flipped so
			// the root's square keeps that sign.
			if (Real>=0)
				{
					return new complex(q, Imag/(q*2));
				}
				else if (Imag>=0)
				{
					return new complex (Imag/(q*2), q);
				}
				else 
				{
					return new complex(-(Imag/(q*2)), -q);
				}
			}

		/// <summary>
		/// Restores a number written by <see cref="GetObjectData"/>.
		/// </summary>
		private complex(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			Real = info.GetDouble("Real");
			Imag = info.GetDouble("Imag");
		}

		/// <summary>
		/// The key names must match those read in the private constructor.
		/// </summary>
		public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			info.AddValue("Real", Real);
			info.AddValue("Imag", Imag);
		}
	}
}
