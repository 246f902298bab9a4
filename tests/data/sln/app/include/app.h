#ifndef APP_H
#define APP_H

#ifdef __cplusplus
extern "C" {
#endif
int app_base(void);
#ifdef __cplusplus
}
#endif

#endif
