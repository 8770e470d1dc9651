/*
 * Declares the managed entry points into the BLAS and LAPACK shared libraries that the matrix
 * classes use for arithmetic and factorizations, plus the complex struct those routines read.
 * Classes such as CCholesky copy a matrix into a native buffer with a cblas copy, hand raw
 * pointers to a Fortran-style routine, and read back a status through its info argument. Buffers
 * are column-major, and a leading dimension must be at least the row count. __crt_dll_initialize
 * only forces the native library to load and __crt_dll_terminate does nothing, so the class holds
 * no state between calls.
 */
using System.Runtime.InteropServices;
using System.Security;

/// <summary>
/// Native entry points used by the library: the BLAS and LAPACK routines of libblas.so.3 and
/// liblapack.so.3. All of them use the cdecl calling convention. SuppressUnmanagedCodeSecurity
/// skips the runtime's security stack walk on each native call, which lowers the cost of frequent
/// calls into the numeric routines.
/// </summary>
internal class Module
{
	/// <summary>
	/// The LAPACK and BLAS Fortran-style routines take every argument by reference, including
	/// sizes, leading dimensions and option characters. That is why the scalars here are pointers
	/// and the option flags are sbyte pointers to single characters.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="zgemm_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zgemm(sbyte* p0, sbyte* p1, int* p2, int* p3, int* p4, _MKL_Complex16* p5, _MKL_Complex16* p6, int* p7, _MKL_Complex16* p8, int* p9, _MKL_Complex16* p10, _MKL_Complex16* p11, int* p12);

	/// <summary>
	/// zpotri turns the Cholesky factor left by zpotrf into the inverse of the Hermitian matrix.
	/// Only the triangle named by p0 is written, so a caller that needs the full matrix must mirror
	/// the other half.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zpotri_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zpotri(sbyte* p0, int* p1, _MKL_Complex16* p2, int* p3, int* p4);

	/// <summary>
	/// zpotrf and dpotrf report their status through the last int pointer. Zero means success, a
	/// negative value marks an illegal argument, and a positive value means the matrix is not
	/// positive definite. This is the convention the inf field follows.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zpotrf_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zpotrf(sbyte* p0, int* p1, _MKL_Complex16* p2, int* p3, int* p4);

	/// <summary>
	/// zpotrs solves A·X = B from a zpotrf factor: p2 is the number of right-hand sides, and p5
	/// holds B on entry and X on return. p0 must name the same triangle that was factored.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zpotrs_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zpotrs(sbyte* p0, int* p1, int* p2, _MKL_Complex16* p3, int* p4, _MKL_Complex16* p5, int* p6, int* p7);

	/// <summary>
	/// zdotc conjugates the entries of the first vector before summing the products; zdotu below
	/// does not.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="zdotc_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zdotc(_MKL_Complex16* p0, int* p1, _MKL_Complex16* p2, int* p3, _MKL_Complex16* p4, int* p5);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="zdotu_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zdotu(_MKL_Complex16* p0, int* p1, _MKL_Complex16* p2, int* p3, _MKL_Complex16* p4, int* p5);

	/// <summary>
	/// zlange returns the norm named by p0: 'M' largest modulus, 'O' or '1' largest column sum, 'I'
	/// largest row sum, 'F' or 'E' Frobenius. The workspace p5 is read only for 'I' and then needs
	/// at least m doubles.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zlange_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern double zlange(sbyte* p0, int* p1, int* p2, _MKL_Complex16* p3, int* p4, double* p5);

	/// <summary>
	/// zgeqrf leaves R on and above the diagonal and Householder vectors below it, with their
	/// scalar factors in p4. Calling it with p6 equal to -1 only writes the best workspace size
	/// into p5[0].
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zgeqrf_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zgeqrf(int* p0, int* p1, _MKL_Complex16* p2, int* p3, _MKL_Complex16* p4, _MKL_Complex16* p5, int* p6, int* p7);

	/// <summary>
	/// zgeqp3 adds column pivoting. On entry a nonzero p4 entry moves that column to the front and
	/// fixes it there, while zero lets it move. On return p4 holds one-based column indices, and p8
	/// is real workspace of 2n doubles.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zgeqp3_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zgeqp3(int* p0, int* p1, _MKL_Complex16* p2, int* p3, int* p4, _MKL_Complex16* p5, _MKL_Complex16* p6, int* p7, double* p8, int* p9);

	/// <summary>
	/// zungqr builds the explicit Q from the first k reflectors left by zgeqrf and needs m &gt;= n
	/// &gt;= k.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zungqr_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zungqr(int* p0, int* p1, int* p2, _MKL_Complex16* p3, int* p4, _MKL_Complex16* p5, _MKL_Complex16* p6, int* p7, int* p8);

	/// <summary>
	/// zunmqr applies Q or Qᴴ from zgeqrf to another matrix without forming Q. p0 is 'L' or 'R' for
	/// the side, and p1 is 'N' or 'C'.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zunmqr_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zunmqr(sbyte* p0, sbyte* p1, int* p2, int* p3, int* p4, _MKL_Complex16* p5, int* p6, _MKL_Complex16* p7, _MKL_Complex16* p8, int* p9, _MKL_Complex16* p10, int* p11, int* p12);

	/// <summary>
	/// zgesdd computes the SVD by divide and conquer and overwrites the input matrix. p5 gets the
	/// singular values in descending order and p8 gets Vᴴ rather than V. p0 chooses how many
	/// columns of U and rows of Vᴴ are formed.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zgesdd_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zgesdd(sbyte* p0, int* p1, int* p2, _MKL_Complex16* p3, int* p4, double* p5, _MKL_Complex16* p6, int* p7, _MKL_Complex16* p8, int* p9, _MKL_Complex16* p10, int* p11, double* p12, int* p13, int* p14);

	/// <summary>
	/// zheev puts the real eigenvalues of a Hermitian matrix into p5 in ascending order. With p0 =
	/// 'V' the eigenvectors replace the matrix column by column, and p8 needs at least 3n-2
	/// doubles.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zheev_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zheev(sbyte* p0, sbyte* p1, int* p2, _MKL_Complex16* p3, int* p4, double* p5, _MKL_Complex16* p6, int* p7, double* p8, int* p9);

	/// <summary>
	/// zgeevx puts eigenvalues in p7, left eigenvectors in p8 and right ones in p10. Each
	/// eigenvector column has Euclidean norm 1 and a real largest component. p0 selects balancing,
	/// and p12 to p17 receive balancing and condition data.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zgeevx_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zgeevx(sbyte* p0, sbyte* p1, sbyte* p2, sbyte* p3, int* p4, _MKL_Complex16* p5, int* p6, _MKL_Complex16* p7, _MKL_Complex16* p8, int* p9, _MKL_Complex16* p10, int* p11, int* p12, int* p13, double* p14, double* p15, double* p16, double* p17, _MKL_Complex16* p18, int* p19, double* p20, int* p21);

	/// <summary>
	/// With p0 = 'L' only the lower triangle is read and replaced by the factor, and the strict
	/// upper triangle keeps its input values. zpotrf behaves the same way, which is why CCholesky.L
	/// copies only the lower part.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dpotrf_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dpotrf(sbyte* p0, int* p1, double* p2, int* p3, int* p4);

	/// <summary>
	/// Real form of zlange, with the same norm characters and workspace rule.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dlange_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern double dlange(sbyte* p0, int* p1, int* p2, double* p3, int* p4, double* p5);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dgeqrf_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dgeqrf(int* p0, int* p1, double* p2, int* p3, double* p4, double* p5, int* p6, int* p7);

	/// <summary>
	/// Unlike zgeqp3 it takes no real workspace, so its status moves to p8.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dgeqp3_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dgeqp3(int* p0, int* p1, double* p2, int* p3, int* p4, double* p5, double* p6, int* p7, int* p8);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dorgqr_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dorgqr(int* p0, int* p1, int* p2, double* p3, int* p4, double* p5, double* p6, int* p7, int* p8);

	/// <summary>
	/// Real form of zunmqr; p1 takes 'T' instead of 'C'.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dormqr_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dormqr(sbyte* p0, sbyte* p1, int* p2, int* p3, int* p4, double* p5, int* p6, double* p7, double* p8, int* p9, double* p10, int* p11, int* p12);

	/// <summary>
	/// Real form of zgesdd; p12 is integer workspace of 8·min(m,n) entries and p13 is the status.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dgesdd_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dgesdd(sbyte* p0, int* p1, int* p2, double* p3, int* p4, double* p5, double* p6, int* p7, double* p8, int* p9, double* p10, int* p11, int* p12, int* p13);

	/// <summary>
	/// dsyev puts the eigenvalues of a symmetric matrix into p5 in ascending order. With p0 = 'V'
	/// the orthonormal eigenvectors replace the matrix.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dsyev_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dsyev(sbyte* p0, sbyte* p1, int* p2, double* p3, int* p4, double* p5, double* p6, int* p7, int* p8);

	/// <summary>
	/// dgeevx splits eigenvalues into real parts p7 and imaginary parts p8. A complex pair is
	/// stored consecutively with the positive imaginary part first, and its eigenvectors share two
	/// real columns j and j+1 as col j ± i·col j+1. For [[0,-1],[1,0]] this gives p7 = {0, 0} and
	/// p8 = {1, -1}.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dgeevx_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dgeevx(sbyte* p0, sbyte* p1, sbyte* p2, sbyte* p3, int* p4, double* p5, int* p6, double* p7, double* p8, double* p9, int* p10, double* p11, int* p12, int* p13, int* p14, double* p15, double* p16, double* p17, double* p18, double* p19, int* p20, int* p21, int* p22);

	/// <summary>
	/// dgelqf leaves L on and below the diagonal and reflectors above it, with their scalar factors
	/// in p4.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dgelqf_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dgelqf(int* p0, int* p1, double* p2, int* p3, double* p4, double* p5, int* p6, int* p7);

	/// <summary>
	/// dorglq forms the explicit Q from those reflectors and needs n &gt;= m &gt;= k.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dorglq_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dorglq(int* p0, int* p1, int* p2, double* p3, int* p4, double* p5, double* p6, int* p7, int* p8);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dormlq_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dormlq(sbyte* p0, sbyte* p1, int* p2, int* p3, int* p4, double* p5, int* p6, double* p7, double* p8, int* p9, double* p10, int* p11, int* p12);

	/// <summary>
	/// The cblas_ functions take sizes and strides by value, unlike the Fortran-style routines
	/// above. cblas_idamax returns a zero-based index.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_idamax", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern uint cblas_idamax(int p0, double* p1, int p2);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_dswap", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void cblas_dswap(int p0, double* p1, int p2, double* p3, int p4);

	/// <summary>
	/// The scalar goes by value here, unlike in the Fortran-style routines.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_dscal", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void cblas_dscal(int p0, double p1, double* p2, int p3);

	/// <summary>
	/// The complex cblas routines take untyped pointers, so any buffer of 16-byte
	/// real-then-imaginary entries can be passed.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_zswap", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void cblas_zswap(int p0, void* p1, int p2, void* p3, int p4);

	/// <summary>
	/// CCholesky calls this with stride 1 on both sides to duplicate a whole n·n matrix before
	/// factoring.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_zcopy", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void cblas_zcopy(int p0, void* p1, int p2, void* p3, int p4);

	/// <summary>
	/// The complex scale factor is passed by pointer, not by value.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_zscal", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void cblas_zscal(int p0, void* p1, void* p2, int p3);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_zdscal", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void cblas_zdscal(int p0, double p1, void* p2, int p3);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_ddot", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern double cblas_ddot(int p0, double* p1, int p2, double* p3, int p4);

	/// <summary>
	/// The norm is computed with scaling, so squared entries do not overflow.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_dnrm2", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern double cblas_dnrm2(int p0, double* p1, int p2);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_dasum", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern double cblas_dasum(int p0, double* p1, int p2);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_dcopy", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void cblas_dcopy(int p0, double* p1, int p2, double* p3, int p4);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_dznrm2", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern double cblas_dznrm2(int p0, void* p1, int p2);

	/// <summary>
	/// Each entry adds |re| + |im| rather than its modulus, so 3+4i adds 7, not 5.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="cblas_dzasum", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern double cblas_dzasum(int p0, void* p1, int p2);

	/// <summary>
	/// dgemm computes C = alpha·op(A)·op(B) + beta·C, with op chosen by p0 and p1 ('N' or 'T'). p2,
	/// p3 and p4 are m, n and k, and C in p11 is overwritten.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="dgemm_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dgemm(sbyte* p0, sbyte* p1, int* p2, int* p3, int* p4, double* p5, double* p6, int* p7, double* p8, int* p9, double* p10, double* p11, int* p12);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dpotrs_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dpotrs(sbyte* p0, int* p1, int* p2, double* p3, int* p4, double* p5, int* p6, int* p7);

	/// <summary>
	/// Real form of zpotri; only the chosen triangle of the inverse is written.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dpotri_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dpotri(sbyte* p0, int* p1, double* p2, int* p3, int* p4);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zunglq_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zunglq(int* p0, int* p1, int* p2, _MKL_Complex16* p3, int* p4, _MKL_Complex16* p5, _MKL_Complex16* p6, int* p7, int* p8);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zgelqf_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zgelqf(int* p0, int* p1, _MKL_Complex16* p2, int* p3, _MKL_Complex16* p4, _MKL_Complex16* p5, int* p6, int* p7);

	/// <summary>
	/// Complex form of dormlq; p1 takes 'C' for the conjugate transpose.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zunmlq_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void zunmlq(sbyte* p0, sbyte* p1, int* p2, int* p3, int* p4, _MKL_Complex16* p5, int* p6, _MKL_Complex16* p7, _MKL_Complex16* p8, int* p9, _MKL_Complex16* p10, int* p11, int* p12);

	/// <summary>
	/// dladiv computes (p0 + i·p1) / (p2 + i·p3) with scaling against overflow and writes the real
	/// part to p4 and the imaginary part to p5. For example, (1 + i) / i gives 1 and -1.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dladiv_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dladiv(double* p0, double* p1, double* p2, double* p3, double* p4, double* p5);

	/// <summary>
	/// Returns sqrt(x² + y²) without overflowing when x² alone would.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dlapy2_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern double dlapy2(double* p0, double* p1);

	/// <summary>
	/// ztrsm solves op(A)·X = alpha·B or X·op(A) = alpha·B for a triangular A. p0 gives the side,
	/// p1 the triangle, p2 the transpose and p3 'U' for a unit diagonal, and B in p9 is overwritten
	/// with X.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="ztrsm_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void ztrsm(sbyte* p0, sbyte* p1, sbyte* p2, sbyte* p3, int* p4, int* p5, _MKL_Complex16* p6, _MKL_Complex16* p7, int* p8, _MKL_Complex16* p9, int* p10);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("libblas.so.3", EntryPoint="dtrsm_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void dtrsm(sbyte* p0, sbyte* p1, sbyte* p2, sbyte* p3, int* p4, int* p5, double* p6, double* p7, int* p8, double* p9, int* p10);

	/// <summary>
	/// These uppercase names are separate native entry points from the lowercase ones. Calls must
	/// use the exact exported names.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zgetri_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void ZGETRI(int* p0, _MKL_Complex16* p1, int* p2, int* p3, _MKL_Complex16* p4, int* p5, int* p6);

	/// <summary>
	/// ZGETRF factors A = P·L·U with partial pivoting. p4 receives min(m,n) one-based row swaps,
	/// and a positive status i means U(i,i) is exactly zero.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zgetrf_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void ZGETRF(int* p0, int* p1, _MKL_Complex16* p2, int* p3, int* p4, int* p5);

	/// <summary>
	/// Solves with ZGETRF output; p5 must be the same pivot array, and p0 is 'N', 'T' or 'C'.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="zgetrs_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void ZGETRS(sbyte* p0, int* p1, int* p2, _MKL_Complex16* p3, int* p4, int* p5, _MKL_Complex16* p6, int* p7, int* p8);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dgetrf_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void DGETRF(int* p0, int* p1, double* p2, int* p3, int* p4, int* p5);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dgetrs_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void DGETRS(sbyte* p0, int* p1, int* p2, double* p3, int* p4, int* p5, double* p6, int* p7, int* p8);

	/// <summary>
	/// Builds the inverse in place from the LU output and its pivots. A positive status marks a
	/// zero pivot, and then no inverse exists.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[DllImport("liblapack.so.3", EntryPoint="dgetri_", CallingConvention=CallingConvention.Cdecl)]
	public unsafe static extern void DGETRI(int* p0, double* p1, int* p2, int* p3, double* p4, int* p5, int* p6);
	/// <summary>
	/// Stood for the Visual C++ runtime's start-up of the unmanaged side. There is no such
	/// runtime here; one harmless BLAS call loads the native library, so a missing BLAS surfaces
	/// in ManagedWrapper.MInitialize's catch.
	/// </summary>
	public static unsafe void __crt_dll_initialize()
	{
		// x is a local on the stack, so &x needs no pinning for the call. The one-element norm is
		// 0 and is discarded.
		double x = 0.0;
		cblas_dnrm2(1, &x, 1);
	}

	/// <summary>
	/// Stood for the Visual C++ runtime's shut-down of the unmanaged side; nothing is held here,
	/// so there is nothing to release.
	/// </summary>
	public static void __crt_dll_terminate()
	{
	}
}

/// <summary>
/// One double-precision complex number as BLAS and LAPACK read it: real part, then imaginary
/// part, the same layout as Zenvatra.MatrixLibrary.complex.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct _MKL_Complex16
{
	/// <summary>
	/// The real part sits at offset 0 and the imaginary part at offset 8, so each entry is 16
	/// bytes, the Fortran COMPLEX*16 layout.
	/// </summary>
	public double real;
	public double imag;
}
