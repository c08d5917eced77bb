/* Stand-in for the Windows DLLs advapi32.dll and kernel32.dll, which Mono can't load here.
   It holds only the calls security.vb declares; whether the user is admin still comes from
   WindowsPrincipal, and the token counts as elevated when the process runs as root.
   Built as libadvapi32.so and libkernel32.so beside the exe (see stubs/start). */
#include <stdint.h>
#include <unistd.h>

#define TOKEN_ELEVATION 20

int OpenProcessToken(intptr_t process, uint32_t access, intptr_t *token)
{
    (void)process;
    (void)access;
    *token = 1;
    return 1;
}

int GetTokenInformation(intptr_t token, int infoclass, int32_t *info, int length, int *returned)
{
    (void)token;
    if (infoclass != TOKEN_ELEVATION || length < 4)
        return 0;
    *info = geteuid() == 0;
    *returned = 4;
    return 1;
}

int CloseHandle(intptr_t handle)
{
    (void)handle;
    return 1;
}
