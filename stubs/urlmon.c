/* Replacement for URLDownloadToFileA of urlmon, a Windows DLL that is not to be had here:
   downloads url (http, https, file) to file on libcurl, following redirects.
   Returns 0 on success, non-zero on failure (an error status included), and then leaves no file. */
#include <stdio.h>
#include <curl/curl.h>

int URLDownloadToFileA(int caller, const char *url, const char *file, int reserved, int callback)
{
    FILE *out = fopen(file, "wb");
    if (!out)
        return 1;
    CURL *curl = curl_easy_init();
    CURLcode rc = CURLE_FAILED_INIT;
    if (curl) {
        curl_easy_setopt(curl, CURLOPT_URL, url);
        curl_easy_setopt(curl, CURLOPT_WRITEDATA, out);
        curl_easy_setopt(curl, CURLOPT_FOLLOWLOCATION, 1L);
        curl_easy_setopt(curl, CURLOPT_FAILONERROR, 1L);
        rc = curl_easy_perform(curl);
        curl_easy_cleanup(curl);
    }
    fclose(out);
    if (rc != CURLE_OK)
        remove(file);
    return rc;
}
