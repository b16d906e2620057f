using System;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// This class is for the ProfileExploringException
    /// </summary>
    public class ProfileExploringException : ApplicationException
    {
        // Construction ***********************************************************
        private eExploreProfileCheckFailure _exploreError;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="ExploreError"></param>
        public ProfileExploringException(eExploreProfileCheckFailure ExploreError)
        {
            // No message is passed to the base, so the failure kind is the only detail this
            // exception carries.
            _exploreError = ExploreError;
        }

        /// <summary>
        /// Access for Profile Exploring Error
        /// </summary>
        public eExploreProfileCheckFailure ExploreError
        {
            // The reason exploring failed, as given at construction.
            get { return _exploreError; }
        }
    }
}
