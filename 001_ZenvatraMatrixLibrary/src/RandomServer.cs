/*
 * Hands out one shared Random, created on first use with the fixed seed 17, so runs repeat the
 * same random fills.
 */
using System;
namespace Zenvatra.MatrixLibrary
{
    class RandomServer
    {
        private static Random mRandom;
        public RandomServer()
        {
        }
        unsafe public static System.Random GetRandom()
        {
            if (mRandom == null)
            {
                mRandom = new Random(17);
            }
            return mRandom;
        }
    }
}
