/*
 * A sorted set of fragments with a lookup that returns the first fragment, in the set's sorted
 * order, whose type is any of the requested types.
 */
using System;
using Agilent.Bioanalyzer.Analysis.Types.Collections;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.Analysis.Fragments
{
    public class FragmentCollection : SortedSet<IFragment>
    {
        public IFragment GetFirstFragmentOfTypes(params FragmentTypeConstant[] typeConstants)
        {
            if (typeConstants.Length < 1)
            {
                throw new ArgumentException("typeConstants.Length < 1");
            }

            // The outer loop runs over the fragments, not the types. With types (A, B), an earlier
            // B fragment wins over a later A one. The method returns null if nothing matches.
            foreach (var fragment in this)
            {
                for (var i = 0; i < typeConstants.Length; i++)
                {
                    if (fragment.FragmentType == typeConstants[i])
                    {
                        return fragment;
                    }
                }
            }

            return null;
        }
    }
}
