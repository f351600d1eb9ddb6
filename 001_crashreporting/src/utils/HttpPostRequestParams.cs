/*
 * Collects named string fields and file parts, then writes them as a multipart/form-data POST body
 * into an HttpWebRequest. Each file part stores functions that open and close its stream, so no
 * content is read until SetupRequest runs. Call SetupRequest only after every parameter is added,
 * because it writes the whole body and closes the request stream.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using crashreporting.jetbrains.annotations;

namespace crashreporting.utils
{
  public class HttpPostRequestParams
  {
    private readonly Dictionary<string, string> m_values = new Dictionary<string, string>();
    private readonly Dictionary<string, FileParam> m_files = new Dictionary<string, FileParam>();

    [PublicAPI]
    public void AddString(string paramName, string value)
    {
      // Reusing a name replaces the earlier value. Strings and files live in separate
      // dictionaries, so one name can appear in both and be sent twice.
      m_values[paramName] = value;
    }

    [PublicAPI]
    public void AddFile(string paramName, string localFileName, string contentMimeType = "application/octet-stream")
    {
      // Only the file's name is taken now, as the part's filename. The file is opened lazily
      // inside SetupRequest, so a missing file fails there, not here.
      var fileInfo = new System.IO.FileInfo(localFileName);
      var fileParam = new FileParam(
        () =>
        {
          return new System.IO.FileStream(localFileName,
            System.IO.FileMode.Open, System.IO.FileAccess.Read);
        },
        stream => stream.Close(),
        fileInfo.Name, contentMimeType
      );
      m_files[paramName] = fileParam;
    }

    [PublicAPI]
    public void AddFile(string paramName, string remoteFileName, byte[] fileContents, string contentMimeType = "application/octet-stream")
    {
      var fileParam = new FileParam(
        () => new System.IO.MemoryStream(fileContents),
        stream => stream.Close(),
        remoteFileName, contentMimeType
      );
      m_files[paramName] = fileParam;
    }

    /// <param name="fileContentStream">The stream will be written to request stream and closed after writing.</param>
    [PublicAPI]
    public void AddFile(string paramName, string remoteFileName, System.IO.Stream fileContentStream, string contentMimeType = "application/octet-stream")
    {
      // The caller's stream is closed after it is copied, so a request built from this part can be
      // written only once.
      var fileParam = new FileParam(() => fileContentStream, stream => stream.Close(), remoteFileName, contentMimeType);
      m_files[paramName] = fileParam;
    }

    public void SetupRequest(HttpWebRequest request)
    {
      // A fresh GUID per request makes it unlikely that the boundary also occurs inside any field
      // or file content.
      var boundary = "-=NextPart_" + Guid.NewGuid();
      // The leading CRLF ends the previous part's content. The same bytes therefore both close one
      // part and open the next.
      var boundaryBytes = Encoding.ASCII.GetBytes("\r\n--" + boundary + "\r\n");

      request.ContentType = "multipart/form-data; boundary=" + boundary;
      request.Method = "POST";

      // ContentType and Method are set above because HttpWebRequest rejects header changes once
      // the request stream is obtained.
      var requestStream = request.GetRequestStream();

      if (m_values.Count > 0)
        foreach (var kvp in m_values)
        {
          requestStream.Write(boundaryBytes, 0, boundaryBytes.Length);
          // The value follows a blank line with no per-part Content-Type, and nothing escapes
          // quotes in the name.
          var template = string.Format(
            "Content-Disposition: form-data; name=\"{0}\"\r\n\r\n{1}", kvp.Key, kvp.Value);
          var header = Encoding.UTF8.GetBytes(template);
          requestStream.Write(header, 0, header.Length);
        }

      if (m_files.Count > 0)
      {
        // A single 4096-byte buffer is reused for copying every file.
        var buffer = new byte[4096];

        foreach (var kvp in m_files)
        {
          requestStream.Write(boundaryBytes, 0, boundaryBytes.Length);
          var fileReqHeader = string.Format(
            "Content-Disposition: form-data; name=\"{0}\"; filename=\"{1}\"\r\nContent-Type: {2}\r\n\r\n",
            kvp.Key, kvp.Value.RemoteFileName, kvp.Value.ContentMimeType
          );
          var fileReqHeaderBytes = Encoding.UTF8.GetBytes(fileReqHeader);
          requestStream.Write(fileReqHeaderBytes, 0, fileReqHeaderBytes.Length);

          System.IO.Stream localFileStream = null;
          try
          {
            localFileStream = kvp.Value.OpenStreamFunc();
            int bytesRead;
            while ((bytesRead = localFileStream.Read(buffer, 0, buffer.Length)) != 0)
              requestStream.Write(buffer, 0, bytesRead);
          }
          finally
          {
            // Runs even when the copy throws, but only if opening the stream succeeded.
            if (localFileStream != null)
              kvp.Value.CloseStreamFunc(localFileStream);
          }
        }
      }

      // The final delimiter ends in "--", which marks the end of the multipart body.
      var closingBytes = Encoding.ASCII.GetBytes("\r\n--" + boundary + "--\r\n");
      requestStream.Write(closingBytes, 0, closingBytes.Length);
      requestStream.Close();
    }

    private class FileParam
    {
      public readonly Func<System.IO.Stream> OpenStreamFunc;
      public readonly Action<System.IO.Stream> CloseStreamFunc;
      public readonly string RemoteFileName;
      public readonly string ContentMimeType;

      public FileParam(Func<System.IO.Stream> openStreamFunc, Action<System.IO.Stream> closeStreamFunc,
        string remoteFileName, string contentMimeType)
      {
        OpenStreamFunc = openStreamFunc;
        CloseStreamFunc = closeStreamFunc;
        RemoteFileName = remoteFileName;
        ContentMimeType = contentMimeType;
      }
    }
  }
}
