#include "app.h"

int app_base(void)
{
    return 1;
}
