/*
 * Converts a time on the separation axis into a size in base pairs, using a curve of marker points
 * that each carry a time and a size. Calculate first stores, in two instance fields, the markers
 * at or before the time and those after it, and GetSize then picks a method from where the time
 * falls. Before the first marker, or when only two markers exist, it interpolates linearly.
 * Otherwise it fits three markers in mobility space, and in the middle of the range it averages
 * the fits from two neighbouring triples. The Find steps must run before GetSize, because the
 * choosers and triple builders read those stored queries.
 */
namespace Agilent.Bioanalyzer.Analysis
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Agilent.Bioanalyzer.Analysis.Mathematical;
    using Agilent.Bioanalyzer.Analysis.Types;

    /// <summary>
    /// This class is used to calculate sizes based on size markers.
    /// </summary>
    public class Size
    {
        /// <summary>
        /// Passed to Functions.Mobility together with each time; the constructor rejects negative
        /// values.
        /// </summary>
        private readonly float separationLength;
        /// <summary>
        /// Markers are read by index: index 0 is treated as the earliest marker and the last index
        /// as the latest.
        /// </summary>
        private readonly StandardCurvePointCollection standardCurve;
        /// <summary>
        /// Both fields hold deferred LINQ queries set by Calculate, so each Count() or ElementAt()
        /// call enumerates the curve again. The left query holds markers with Time &lt;= time,
        /// nearest first; the right query holds markers with Time &gt; time, nearest first.
        /// </summary>
        private IEnumerable<StandardCurvePoint> nearestStandardCurvePointsToTheLeft;
        private IEnumerable<StandardCurvePoint> nearestStandardCurvePointsToTheRight;

        /// <summary>
        /// Initializes a new instance of the <see cref="Size"/> class.
        /// </summary>
        /// <param name="standardCurve">the size markers</param> 
        /// <param name="separationLength">the separation length</param>
        public Size(StandardCurvePointCollection standardCurve, float separationLength)
        {
            if (standardCurve == null)
            {
                throw new ArgumentNullException("standardCurve");
            }

            // At least two markers are needed so that linear interpolation always has two points
            // to work with.
            if (standardCurve.Count < 2)
            {
                throw new ArgumentException("standardCurve.Count < 2");
            }

            if (separationLength < 0)
            {
                throw new ArgumentOutOfRangeException("separationLength");
            }

            this.standardCurve = standardCurve;
            this.separationLength = separationLength;
        }

        /// <summary>
        /// Calculates the size in base pairs of a single signal point.
        /// </summary>
        /// <param name="time">signal point to calculation the size of, e.g. a retention time.</param>
        /// <returns>size in base pairs (bp)</returns>
        public float Calculate(float time)
        {
            // Order matters here: GetSize and the helpers it calls read the two fields that these
            // calls set.
            this.FindNearestStandardCurvePointsLeftOf(time);
            this.FindNearestStandardCurvePointsRightOf(time);
            return this.GetSize(time);
        }

        private static float InterpolateSize(float time, IList<StandardCurvePoint> surroundingStandardCurvePoints)
        {
            int standardCurvePointCount = surroundingStandardCurvePoints.Count;
            // Only the first and last points are used, so in a three-point list the middle one is
            // ignored.
            if (standardCurvePointCount < 2)
            {
                throw new AnalysisException("surroundingStandardCurvePoints.Count < 2");
            }
            
            // A point that holds only the time is interpolated against the two outer points, and
            // its Size is the result.
            var samplePoint = new StandardCurvePoint(time, 0, 0);
            samplePoint = samplePoint.Interpolate(surroundingStandardCurvePoints[0], surroundingStandardCurvePoints[standardCurvePointCount - 1]);

            return samplePoint.Size;
        }

        /// <summary>
        /// Fits size = A / (mobility - C) + B through three markers, each converted to a mobility
        /// with Functions.Mobility. It then evaluates that curve at the mobility for the given
        /// time. Exactly three points are required.
        /// </summary>
        private float DoLocalSouthernSizing(float time, IList<StandardCurvePoint> surroundingStandardCurvePoints)
        {
            if (surroundingStandardCurvePoints.Count != 3)
            {
                throw new AnalysisException("surroundingStandardCurvePoints.Count != 3");
            }

            float a1 = Functions.Mobility(this.separationLength, surroundingStandardCurvePoints[0].Time);
            float s1 = surroundingStandardCurvePoints[0].Size;

            float a2 = Functions.Mobility(this.separationLength, surroundingStandardCurvePoints[1].Time);
            float s2 = surroundingStandardCurvePoints[1].Size;

            float a3 = Functions.Mobility(this.separationLength, surroundingStandardCurvePoints[2].Time);
            float s3 = surroundingStandardCurvePoints[2].Size;

            // Shared denominator of B, C and the squared term in A. When it is zero the fit cannot
            // be formed, so the first and third markers are used for linear interpolation instead.
            float term1 = (-s1 * a3) + (s2 * a3) - (s2 * a1) + (a2 * s1) - (a2 * s3) + (a1 * s3);

            if (term1 == 0)
            {
                return InterpolateSize(time, surroundingStandardCurvePoints);
            }

            // A is a double because it multiplies six differences and divides by term1 squared.
            double A = -(-a3 + a2) * (-a3 + a1) * (a1 - a2) * (-s3 + s2) * (s1 - s3) * (-s2 + s1) / Functions.Square(term1);
            float B = -((-s1 * a1 * s3) + (s1 * s3 * a3) - (s2 * a2 * s1) + (s2 * a2 * s3) - (s2 * s3 * a3) + (s2 * s1 * a1)) / term1;
            float C = ((-s2 * a2 * a1) + (s2 * a2 * a3) - (s1 * a1 * a3) + (a1 * s3 * a3) - (a2 * s3 * a3) + (a2 * s1 * a1)) / term1;

            float localMobility = Functions.Mobility(this.separationLength, time);

            // Because A is a double, a localMobility equal to C gives infinity or NaN here rather
            // than an exception.
            return (float)((A / (localMobility - C)) + B);
        }

        private void FindNearestStandardCurvePointsLeftOf(float time)
        {
            // Negative times are rejected here; this is the only check Calculate makes on its
            // input.
            if (time < 0) 
            {
                throw new ArgumentOutOfRangeException("time");
            }
            
            // With markers at 20, 30, 40, 50 and 60 and time 45, this yields 40, 30, 20. A time
            // equal to a marker's time counts as left.
            this.nearestStandardCurvePointsToTheLeft = from standardCurvePoint in standardCurve.Cast<StandardCurvePoint>()
                                                       where standardCurvePoint.Time <= time
                                                       orderby standardCurvePoint.Time descending
                                                       select standardCurvePoint;
        }

        private void FindNearestStandardCurvePointsRightOf(float time)
        {
            if (time < 0) 
            {
                throw new ArgumentOutOfRangeException("time");
            }

            // For time 45 and the same markers, this yields 50, 60.
            this.nearestStandardCurvePointsToTheRight = from standardCurvePoint in standardCurve.Cast<StandardCurvePoint>()
                                                        where standardCurvePoint.Time > time
                                                        orderby standardCurvePoint.Time ascending
                                                        select standardCurvePoint;
        }

        /// <summary>
        /// Builds the triple nearest-left, nearest-right, second-right, which is ascending in time;
        /// for time 25 and markers 20 to 60 that is 20, 30, 40.
        /// </summary>
        private StandardCurvePointCollection FindOneStandardCurvePointBelowAndTwoAbove()
        {
            if (this.nearestStandardCurvePointsToTheLeft.Count() < 1)
            {
                throw new AnalysisException("this.nearestStandardCurvePointsToTheLeft.Count() < 1");
            }
            
            if (this.nearestStandardCurvePointsToTheRight.Count() < 2)
            {
                throw new AnalysisException("this.nearestStandardCurvePointsToTheRight.Count() < 2");
            }

            return new StandardCurvePointCollection()
            {
                this.nearestStandardCurvePointsToTheLeft.ElementAt(0),
                this.nearestStandardCurvePointsToTheRight.ElementAt(0),
                this.nearestStandardCurvePointsToTheRight.ElementAt(1) //// need two points above
            };
        }

        /// <summary>
        /// Builds the triple second-left, nearest-left, nearest-right, which is ascending in time;
        /// for time 55 and markers 20 to 60 that is 40, 50, 60.
        /// </summary>
        private StandardCurvePointCollection FindTwoStandardCurvePointsBelowAndOneAbove()
        {
            if (this.nearestStandardCurvePointsToTheLeft.Count() < 2)
            {
                throw new AnalysisException("this.nearestStandardCurvePointsToTheLeft.Count() < 2");
            }

            if (this.nearestStandardCurvePointsToTheRight.Count() < 1)
            {
                throw new AnalysisException("this.nearestStandardCurvePointsToTheRight.Count() < 1");
            }

            return new StandardCurvePointCollection()
            {
                this.nearestStandardCurvePointsToTheLeft.ElementAt(1), //// need two points below
                this.nearestStandardCurvePointsToTheLeft.ElementAt(0),
                this.nearestStandardCurvePointsToTheRight.ElementAt(0)
            };
        }

        /// <summary>
        /// Trace with markers at 20, 30, 40, 50 and 60. Time 10 interpolates from (0, 0) to the 20
        /// marker, and time 60 or later uses 40, 50, 60. Time 25 has one marker left and four
        /// right, so it uses 20, 30, 40. Time 55 has one marker right, so it uses 40, 50, 60. Time
        /// 45 has three left and two right, so it averages the fits from 30, 40, 50 and 40, 50, 60.
        /// </summary>
        private float GetSize(float time)
        {
            if (this.IsBelowBeginningOfSizeRange(time))
            {
                return this.InterpolateSizeBetweenZeroAndFirstStandardCurvePoint(time);
            }

            // With only two curve points, the size is taken linearly from those two points.
            if (this.standardCurve.Count < 3)
            {
                return InterpolateSize(time, this.standardCurve);
            }

            // Times past the last marker are extrapolated from the last three curve points.
            if (this.IsAtOrBeyondEndOfSizeRange(time))
            {
                return this.GetSizeOutOfLastThreeStandardCurvePoints(time);
            }

            if (this.IsNearBeginningOfSizeRange())
            {
                return this.GetSizeOutOfOneStandardCurvePointBelowAndTwoAbove(time);
            }

            if (this.IsNearEndOfSizeRange())
            {
                return this.GetSizeOutOfTwoStandardCurvePointsBelowAndOneAbove(time);
            }

            // Neither end case applies here, which means at least three markers lie left and two
            // right, so both triples can be built.
            float sizeOutOfTwoStandardCurvePoints = this.GetSizeOutOfTwoStandardCurvePointsBelowAndOneAbove(time);
            float sizeOutOfOneStandardCurvePoints = this.GetSizeOutOfOneStandardCurvePointBelowAndTwoAbove(time);

            return 0.5f * (sizeOutOfTwoStandardCurvePoints + sizeOutOfOneStandardCurvePoints);
        }

        private float GetSizeOutOfLastThreeStandardCurvePoints(float time)
        {
            int standardCurvePointCount = this.standardCurve.Count;
            // The last three markers by index; this path does not use the stored Find results.
            var surroundingStandardCurvePoints = new StandardCurvePointCollection() 
                                                     {
                                                         this.standardCurve[standardCurvePointCount - 3],
                                                         this.standardCurve[standardCurvePointCount - 2],
                                                         this.standardCurve[standardCurvePointCount - 1]
                                                     };
            return this.DoLocalSouthernSizing(time, surroundingStandardCurvePoints);
        }

        private float GetSizeOutOfOneStandardCurvePointBelowAndTwoAbove(float time)
        {
            StandardCurvePointCollection surroundingStandardCurvePoints = this.FindOneStandardCurvePointBelowAndTwoAbove();
            return this.DoLocalSouthernSizing(time, surroundingStandardCurvePoints);
        }

        private float GetSizeOutOfTwoStandardCurvePointsBelowAndOneAbove(float time)
        {
            StandardCurvePointCollection surroundingStandardCurvePoints = this.FindTwoStandardCurvePointsBelowAndOneAbove();
            return this.DoLocalSouthernSizing(time, surroundingStandardCurvePoints);
        }

        private float InterpolateSizeBetweenZeroAndFirstStandardCurvePoint(float time)
        {
            // The origin (time 0, size 0) stands in as the lower point, so times from 0 up to the
            // first marker are interpolated between size 0 and that marker's size.
            var surroundingStandardCurvePoints = new StandardCurvePointCollection() 
                                                     {
                                                         new StandardCurvePoint(0, 0, 0), 
                                                         this.standardCurve[0] 
                                                     };
            return InterpolateSize(time, surroundingStandardCurvePoints);
        }

        private bool IsAtOrBeyondEndOfSizeRange(float time)
        {
            // A time equal to the last marker counts as beyond the end, so it takes the last-three
            // fit rather than the neighbour logic.
            return time >= this.standardCurve[this.standardCurve.Count - 1].Time;
        }

        private bool IsBelowBeginningOfSizeRange(float time)
        {
            return time < this.standardCurve[0].Time;
        }

        private bool IsNearBeginningOfSizeRange()
        {
            // The test uses <= 2, so a time with exactly two markers at or before it still takes
            // the one-below, two-above fit, as long as two markers lie after it.
            return this.nearestStandardCurvePointsToTheLeft.Count() <= 2 && this.nearestStandardCurvePointsToTheRight.Count() >= 2;
        }

        private bool IsNearEndOfSizeRange()
        {
            // True when fewer than two markers lie after the time, so only the two-below,
            // one-above triple can be built.
            return this.nearestStandardCurvePointsToTheRight.Count() < 2;
        }
    }
}
