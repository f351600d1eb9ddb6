using System.Net;
using crashreporting.jetbrains.annotations;
using crashreporting.utils;

namespace System.Net
{
    internal static class HttpPostRequestParamsExtensions
    {
        #region Public API

        /// <summary>
        /// Fill in an HTTP POST request with the data specified in parameters, setting its content type and length and writing its request stream.
        /// </summary>
        /// <param name="request">The HTTP request to send.</param>
        /// <param name="parameters">The parameters to send in the request.</param>
        [PublicAPI]
        public static void SetupPostRequest(this HttpWebRequest request, HttpPostRequestParams parameters)
        {
            // The extension adds no logic of its own; all header setup and stream writing happen
            // in HttpPostRequestParams.SetupRequest, so any change in behaviour belongs there.
            parameters.SetupRequest(request);
        }

        #endregion
    }
}
