using System;
using System.Collections.Generic;
using System.Linq;
using Agilent.Bioanalyzer.Analysis.Types;

namespace Agilent.Bioanalyzer.Analysis.Mathematical {
    public static class Functions {
        #region Constants
        //taken from cephes math library
        /* Natural log of 2^1024 to 10^-9 (actually, 2^1024*(1-2^-53).) */
        const double MaxLog = 709.782712893384; /* log(2^1024) */
        #endregion

        #region Static Methods
        /// <summary>
        /// Calculates the error function  of x.
        /// </summary>
        /// <remarks>
        /// References:
        /// W. J. Cody, "Rational Chebyshev Approximations for the Error Function",
        /// Math. Comp., 1969, PP. 631-638. 
        /// Stephen L. Moshier, "Cephes Math Library", S_erf, L 7.1.
        /// </remarks>
        /// <param name="x"></param>
        /// <returns></returns>
        public static double ErrorFunction(double x) {
            // P[] and Q[] are monomial sum representation coefficients.
            // For |x| <= 1 the function calculated here takes the form (with z = x*x):
            //		f(x) = x (P[0]*z**4+P[1]*z**3+P[2]*z**2+P[3]*z+P[4]) / (z**5+Q[0]*z**4+Q[1]*z**3+Q[2]*z**2+Q[3]*z+Q[4]).
            double[] P = { 9.604973739870516, 90.02601972038427, 2232.005345946843, 7003.325141128051, 55592.30130103949 };
            double[] Q = { 33.56171416475031, 521.3579497801527, 4594.323829709801, 22629.000061389095, 49267.39426086359 };

            // Each of the two methods hands off only within the other's range, so the recursion
            // between them stops after one step.
            if (Math.Abs(x) > 1) {
                return 1 - ErrorfunctionComplement(x);
            } else {
                double z = x * x;
                // The numerator carries the factor x, so ErrorFunction(0) is exactly 0 and the
                // result is odd in x.
                return x * PolynomEvaluation(z, P, 4) / P1Evl(z, Q, 5);
            }
        }

        /// <summary>
        /// Fits a polynomial of order 'degree' to the data
        /// </summary>
        /// <param name="signal">The signal to apply the fit to.</param>
        /// <param name="degree">The degree of the polynomial.</param>
        /// <returns>The coefficients of the polynomial.</returns>
        public static double[] LeastSquareFit(SignalPointCollection signal, int degree) {
            if(signal == null) {
                throw new ArgumentNullException("signal");
            }
            // X values follow signal.UseAligned; Y values are taken as stored.
            var valuesX = new Single[signal.Count];
            var valuesY = new Single[signal.Count];
            for(int i = 0; i < signal.Count; i++) {
                valuesX[i] = signal[i].X(signal.UseAligned);
                valuesY[i] = signal[i].Y;
            }

            return LeastSquareFit(valuesX, valuesY, degree);
        }

        /// <summary>
        /// Fits a polynomial of order 'degree' to the data
        /// </summary>
        /// <param name="valuesX">X-Values representing the data.</param>
        /// <param name="valuesY">Y-Values representing the data.</param>
        /// <param name="degree">The degree of the polynomial.</param>
        /// <returns>The coefficients of the polynomial.</returns>
        public static double[] LeastSquareFit(Single[] valuesX, Single[] valuesY, int degree) {
            if (valuesX.Length != valuesY.Length) {
                throw new AnalysisException("xValues and yValues differ in size.");
            }
            // The matrix is a fixed 20 x 20 row-major grid addressed as arrayDimension*row+col.
            // The degree must stay at 19 or below, because 20 indexes past both rightHandSide and matrix.
            const int arrayDimension = 20;

            var matrix  = new double[arrayDimension * arrayDimension];
            // coefficients receives degree+1 values, lowest power first, so coefficients[0] is the constant term.
            var coefficients= new double[degree+1];
            var rightHandSide = new double[arrayDimension];
            //create matrix x^i*x^(i+1)+..+x^(i+degree)
            for(int i=0;i<=degree;i++)
                for(int j=i;j<=degree;j++) {
                    matrix[arrayDimension*i+j]=0;
                    for(int n=0;n<valuesX.Length;n++) {
                        if(valuesX[n]!=0)
                            matrix[arrayDimension*i+j]=Math.Pow(valuesX[n],i)*Math.Pow(valuesX[n],j)+matrix[arrayDimension*i+j];
                    }
                    // The normal matrix is symmetric, so only the upper triangle is summed and
                    // then mirrored.
                    if(i!=j)
                        matrix[arrayDimension*j+i]=matrix[arrayDimension*i+j];
                }
            // create vector x^0*y+x^1*y+x^2*y+...+x^degree*y
            for(int i=0;i<=degree;i++) {
                rightHandSide[i]=0;
                for(int n=0;n<valuesX.Length;n++) {
                    if(valuesX[n]!=0)
                        rightHandSide[i]=rightHandSide[i]+Math.Pow(valuesX[n],i)*valuesY[n];
                }
            }

            // The argument order matters: rightHandSide is the right-hand side that Gauss reduces in
            // place, and coefficients receives the solution. Both matrix and rightHandSide are overwritten.
            Gauss(degree, matrix, arrayDimension, rightHandSide, coefficients);

            return coefficients;
        }

        /// <summary>
        /// Fits a straight line through the data
        /// </summary>
        /// <param name="signal">signal point list</param>
        /// <param name="a">y Axis intercept</param>
        /// <param name="b">Slope</param>
        /// <param name="siga">uncertainity of y axis intercept</param>
        /// <param name="sigb">uncertainity of slope</param>
        /// <param name="chi2">chi^2</param>
        /// <param name="q"></param>
        public static void LinearFit(SignalPointCollection signal, out Double a, out Double b,
                out Double siga, out Double sigb, out Double chi2, out Double q) {
            if(signal == null) {
                throw new ArgumentNullException("signal");
            }
            var valuesX = new Single[signal.Count];
            var valuesY = new Single[signal.Count];
            for(int i = 0; i < signal.Count; i++) {
                valuesX[i] = signal[i].X(signal.UseAligned);
                valuesY[i] = signal[i].Y;
            }
            LinearFit(valuesX, valuesY, out a, out b, out siga, out sigb, out chi2, out q);
        }

        /// <summary>
        /// Fits a straight line through the data
        /// </summary>
        /// <param name="valuesX">X-values</param>
        /// <param name="valuesY">y-values</param>
        /// <param name="a">y Axis intercept</param>
        /// <param name="b">Slope</param>
        /// <param name="siga">uncertainity of y axis intercept</param>
        /// <param name="sigb">uncertainity of slope</param>
        /// <param name="chi2">chi^2</param>
        /// <param name="q"></param>
        public static void LinearFit(Single[] valuesX, Single[] valuesY,
                out Double a, out Double b, out Double siga, out Double sigb, out Double chi2, out Double q) {
            if (valuesX.Length != valuesY.Length) {
                throw new AnalysisException("xValues and yValues differ in size.");
            }
            // b first accumulates the centred cross-sum and becomes the slope only after it is
            // divided by xx.
            b = 0;
            double sumX = 0;
            double sumY = 0;

            for (int i = 0; i < valuesX.Length; i++) {
                sumX += valuesX[i];
                sumY += valuesY[i];
            }
            double X = valuesX.Length;
            double avgX = sumX/X;
            double xx = 0;

            for (int i = 0; i < valuesX.Length; i++) {
                double t = valuesX[i] - avgX;
                xx += Square(t);
                b += t * valuesY[i];
            }

            // xx is zero when all x values are equal or the arrays are empty, which gives an
            // infinite or NaN slope instead of an exception. Example: x = {0,1,2}, y = {1,3,5}
            // gives avgX 1, xx 2, b = 4/2 = 2, a = (9 - 3*2)/3 = 1.
            b /= xx;
            a = (sumY - sumX*b)/X;
            siga = Math.Sqrt((1.0+Square(sumX)/(X*xx))/X);
            sigb = Math.Sqrt(1.0/xx);
            chi2 = 0.0;
            // q is always returned as 1.0.
            q = 1.0;
            for (int i = 0; i < valuesX.Length; i++) {
                chi2 += Square(valuesY[i] - a - b * valuesX[i]);
            }
            // With fewer than three points the divisor is zero or negative, so siga and sigb come
            // out infinite or NaN.
            double t2 = Math.Sqrt(chi2/(valuesX.Length - 2));
            siga *= t2;
            sigb *= t2;
        }

        /// <summary>
        /// Calculates the median of signal points.
        /// </summary>
        /// <param name="signal">A group of signal points to be evaluated.</param>
        /// <param name="startTime">Start time [min] of the time range to be evaluated (inclusive).</param>
        /// <param name="endTime">End time [min] of the time range to bu evaluated (inclusive).</param>
        /// <returns>Median of the signal points in the given time range.</returns>
        public static Single Median(SignalPointCollection signal, Single startTime, Single endTime) {
            if (signal.Count < 2) {
                throw new AnalysisException("Signal does not contain enough data points.");
            }
            var evaluatedPoints = new List<Single>();
            foreach (SignalPoint point in signal) {
                // The filter always uses AlignedX, whatever signal.UseAligned says, and both
                // bounds are inclusive.
                double time = point.AlignedX;
                if (time >= startTime && time <= endTime) {
                    evaluatedPoints.Add(point.Y);
                }
            }
            if (evaluatedPoints.Count < 1) {
                throw new AnalysisException("No data points within given range.");
            }
            evaluatedPoints.Sort();
            // For an even count this picks the upper of the two middle values, e.g. {1,2,3,4}
            // returns 3.
            return evaluatedPoints[evaluatedPoints.Count/2];
        }

        /// <summary>
        /// Calculates the mobility of an analyte from migration time and length of the channel.
        /// </summary>
        /// <param name="distance">Distance in [mm] from the grid membrane to the dada column detector.</param>
        /// <param name="time">Migration time of the analyte in [s].</param>
        /// <returns>Returns mobility in the units [mm/s].</returns>
        public static Single Mobility(Single distance, Single time) {
            // Only an exact zero is rejected; a negative time gives a negative mobility. Example:
            // 50 mm over 100 s yields 0.5 mm/s.
            if (time == 0) {
                throw new ArgumentOutOfRangeException("time");
            }
            return distance / time;
        }

        /// <summary>
        /// Calculates the square of the input value.
        /// </summary>
        /// <param name="value">Value to be squared.</param>
        /// <returns>value * value</returns>
        public static double Square(double value) {
            return value * value;
        }

        /// <summary>
        /// Converts an array of values of arbitrary unit to its standard deviation.
        /// </summary>
        /// <param name="data">Arbitrary numeric data source (e.g., migration times, marker positions and numbers of bases).</param>
        /// <param name="mean">Output variable for mean value of input array.</param>
        /// <param name="stdv">Output variable for standard deviation of values in array.</param>
        internal static void StdDev(Double[] data, ref Double mean, ref Double stdv) {
            mean = 0;
            foreach (var o in data) {
                mean = mean + o;
            }
            // An empty array yields NaN for both mean and stdv.
            mean = mean / data.Length;
            double sigma = 0;
            foreach (var o in data) {
                var dreal = o;
                sigma += (dreal - mean) * (dreal - mean);
            };
            // This divides by N, not N-1, giving the population deviation. Example: {2,4} gives
            // mean 3 and stdv 1.
            stdv = Math.Pow(sigma / data.Length, 0.5);
        }
        #endregion

        #region Internal helper methods
        //process the compliment of error-function for x
        private static double ErrorfunctionComplement(double a) {
            // rational approximation coefficients.
            double[] P = {
                            2.46196981473530512524E-10,
                            5.64189564831068821977E-1,
                            7.46321056442269912687E0,
                            4.86371970985681366614E1,
                            1.96520832956077098242E2,
                            5.26445194995477358631E2,
                            9.34528527171957607540E2,
                            1.02755188689515710272E3,
                            5.57535335369399327526E2};
            double[] Q = {
                            1.32281951154744992508E1,
                            8.67072140885989742329E1,
                            3.54937778887819891062E2,
                            9.75708501743205489753E2,
                            1.82390916687909736289E3,
                            2.24633760818710981792E3,
                            1.65666309194161350182E3,
                            5.57535340817727675546E2};
            double[] R = {
                            5.64189583547755073984E-1,
                            1.27536670759978104416E0,
                            5.01905042251180477414E0,
                            6.16021097993053585195E0,
                            7.40974269950448939160E0,
                            2.97886665372100240670E0};
            double[] S = {
                            2.26052863220117276590E0,
                            9.39603524938001434673E0,
                            1.20489539808096656605E1,
                            1.70814450747565897222E1,
                            9.60896809063285878198E0,
                            3.36907645100081516050E0};

            double x, y, z, p, q;

            if (a < 0)
                x = -a;
            else
                x = a;

            // Below 1 the complement is taken from ErrorFunction, which only calls back here for
            // |x| > 1, so the recursion cannot loop.
            if (x < 1.0)
                return 1.0 - ErrorFunction(a);
            else {
                z = -a * a;
                // Past this bound exp underflows to zero, so the limit is returned directly: 0 for
                // large positive a, 2 for large negative a.
                if (z < -MaxLog) {
                    if (a < 0)
                        return (2.0);
                    // overflow of maximum (MAXLOG) is reached
                    else
                        return (0.0);
                }
                z = Math.Exp(z);
                // One rational approximation covers 1 <= |a| < 8 and the other covers |a| >= 8.
                // Both are evaluated on |a|.
                if (x < 8.0) {
                    p = PolynomEvaluation(x, P, 8);
                    q = P1Evl(x, Q, 8);
                } else {
                    p = PolynomEvaluation(x, R, 5);
                    q = P1Evl(x, S, 6);
                }
                y = (z * p) / q;

                // erfc(-a) = 2 - erfc(a), so negative arguments are computed on |a| and then
                // mirrored.
                if (a < 0)
                    y = 2.0 - y;

                // A product that still underflowed to zero is returned as the exact limit.
                if (y == 0.0) {
                    if (a < 0)
                        return (2.0);
                    else
                        return (0.0);
                } else
                    return (y);
            }
        }

        //in-place gauss algorithm to create triangle matrix. (no pivot search)
        private static void Gauss(int degree, double[] matrix, int arrayDimension, double[] b, double[] coeffs) {
            // There is no pivot search. A zero on the diagonal divides by zero and yields infinite
            // or NaN coefficients instead of an exception.
            for (int k = 0; k < degree; k++) {
                for (int i = k + 1; i <= degree; i++) {
                    double t = matrix[arrayDimension * i + k] / matrix[arrayDimension * k + k];
                    for (int j = k + 1; j <= degree; j++) {
                        matrix[arrayDimension * i + j] = matrix[arrayDimension * i + j] - t * matrix[arrayDimension * k + j];
                    }
                    b[i] = b[i] - t * b[k];
                }
            }

            // Back substitution runs from the last row up, and each unknown uses the ones already
            // solved below it.
            for (int i = degree; i >= 0; i--) {
                coeffs[i] = b[i];
                for (int j = i+1; j <= degree; j++) {
                    coeffs[i] = coeffs[i] - matrix[arrayDimension * i + j] * coeffs[j];
                }
                coeffs[i] = coeffs[i] / matrix[arrayDimension*i + i];
            }
        }

        //	Evaluates the polynomial of degree n with leading coefficient 1:
        //	f(x) = x**n + coef[0]*x**(n-1) + coef[1]*x**(n-2) +...+ coef[n-1].
        private static double P1Evl(double x, double[] coef, int n) {
            // The leading coefficient 1 is implied, so coef needs n entries. Example: P1Evl(2, {1,
            // 2}, 2) = 2^2 + 1*2 + 2 = 8.
            double ans = x + coef[0];
            for (int i = 1; i < n; i++) {
                ans = ans * x + coef[i];
            }
            return ans;
        }

        //	Evaluates the polynomial of degree n:
        //	f(x) = coef[0]*x**n + coef[1]*x**(n-1) +...+ coef[n]
        private static double PolynomEvaluation(double x, double[] coef, int n) {
            // coef needs n+1 entries. Example: PolynomEvaluation(2, {1, 2, 3}, 2) = 1*4 + 2*2 + 3
            // = 11.
            double ans = coef[0];
            for (int i = 1; i <= n; i++) {
                ans = ans * x + coef[i];
            }
            return ans;
        }
        #endregion
    }
}
