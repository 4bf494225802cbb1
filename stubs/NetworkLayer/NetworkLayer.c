/*
 * Stand-in for NetworkLayer.dll, the native TCP server library that modDplayHosting declares.
 * POSIX sockets and one background thread; it holds only the six functions the code calls.
 * Build: gcc -shared -fPIC -pthread -o libNetworkLayer.so NetworkLayer.c
 */
#include <arpa/inet.h>
#include <netinet/in.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <unistd.h>

#define MAX_DISCONNECTS_PER_POLL 200
#define READ_SIZE 4096

struct message {
    uint32_t client_id;
    int len;
    struct message *next;
    unsigned char data[];
};

struct client {
    uint32_t id;
    int fd;
};

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_t worker;
static int hosting;
static int listen_fd = -1;
static int wake_pipe[2] = {-1, -1};
static uint32_t next_client_id = 1;
static struct client *clients;
static int client_count;
static struct message *queue_head, *queue_tail;
static uint32_t *disconnected;
static int disconnected_count, disconnected_capacity;

/* Callers hold the lock. */
static void note_disconnect(uint32_t id)
{
    if (disconnected_count == disconnected_capacity) {
        disconnected_capacity = disconnected_capacity ? disconnected_capacity * 2 : 64;
        disconnected = realloc(disconnected, disconnected_capacity * sizeof *disconnected);
    }
    disconnected[disconnected_count++] = id;
}

static void drop_client(int index)
{
    close(clients[index].fd);
    note_disconnect(clients[index].id);
    clients[index] = clients[--client_count];
}

static void enqueue(uint32_t id, const unsigned char *data, int len)
{
    struct message *m = malloc(sizeof *m + len);
    m->client_id = id;
    m->len = len;
    m->next = NULL;
    memcpy(m->data, data, len);
    if (queue_tail)
        queue_tail->next = m;
    else
        queue_head = m;
    queue_tail = m;
}

static int find_client(uint32_t id)
{
    for (int i = 0; i < client_count; i++)
        if (clients[i].id == id)
            return i;
    return -1;
}

/* Accepts clients and reads their sockets until the wake pipe is written. */
static void *serve(void *unused)
{
    (void)unused;
    unsigned char buffer[READ_SIZE];
    for (;;) {
        pthread_mutex_lock(&lock);
        int n = client_count;
        struct pollfd *fds = calloc(n + 2, sizeof *fds);
        uint32_t *ids = calloc(n + 1, sizeof *ids);
        fds[0].fd = wake_pipe[0];
        fds[1].fd = listen_fd;
        for (int i = 0; i < n; i++) {
            fds[i + 2].fd = clients[i].fd;
            ids[i] = clients[i].id;
        }
        for (int i = 0; i < n + 2; i++)
            fds[i].events = POLLIN;
        pthread_mutex_unlock(&lock);

        if (poll(fds, n + 2, -1) < 0 || fds[0].revents) {
            free(fds);
            free(ids);
            return NULL;
        }
        pthread_mutex_lock(&lock);
        for (int i = 0; i < n; i++) {
            if (!fds[i + 2].revents)
                continue;
            int len = recv(fds[i + 2].fd, buffer, sizeof buffer, 0);
            int index = find_client(ids[i]);
            if (len > 0)
                enqueue(ids[i], buffer, len);
            else if (index >= 0)
                drop_client(index);
        }
        if (fds[1].revents & POLLIN) {
            int fd = accept(listen_fd, NULL, NULL);
            if (fd >= 0) {
                clients = realloc(clients, (client_count + 1) * sizeof *clients);
                clients[client_count].id = next_client_id++;
                clients[client_count].fd = fd;
                client_count++;
            }
        }
        pthread_mutex_unlock(&lock);
        free(fds);
        free(ids);
    }
}

int HostTCPServerByIP(const char *ip, unsigned short port, int log)
{
    (void)log;
    struct sockaddr_in address = {0};
    address.sin_family = AF_INET;
    address.sin_port = htons(port);
    pthread_mutex_lock(&lock);
    if (hosting || ip == NULL || inet_pton(AF_INET, ip, &address.sin_addr) != 1) {
        pthread_mutex_unlock(&lock);
        return 0;
    }
    int one = 1;
    listen_fd = socket(AF_INET, SOCK_STREAM, 0);
    setsockopt(listen_fd, SOL_SOCKET, SO_REUSEADDR, &one, sizeof one);
    if (listen_fd < 0 || bind(listen_fd, (struct sockaddr *)&address, sizeof address) != 0 ||
        listen(listen_fd, 16) != 0 || pipe(wake_pipe) != 0) {
        if (listen_fd >= 0)
            close(listen_fd);
        listen_fd = -1;
        pthread_mutex_unlock(&lock);
        return 0;
    }
    hosting = 1;
    pthread_create(&worker, NULL, serve, NULL);
    pthread_mutex_unlock(&lock);
    return 1;
}

void ShutDownTCPServer(void)
{
    pthread_mutex_lock(&lock);
    if (!hosting) {
        pthread_mutex_unlock(&lock);
        return;
    }
    hosting = 0;
    pthread_mutex_unlock(&lock);
    write(wake_pipe[1], "x", 1);
    pthread_join(worker, NULL);

    pthread_mutex_lock(&lock);
    close(wake_pipe[0]);
    close(wake_pipe[1]);
    close(listen_fd);
    listen_fd = -1;
    while (client_count > 0)
        drop_client(client_count - 1);
    while (queue_head) {
        struct message *m = queue_head;
        queue_head = m->next;
        free(m);
    }
    queue_tail = NULL;
    pthread_mutex_unlock(&lock);
}

int IsTCPClientExists(uint32_t client_id)
{
    pthread_mutex_lock(&lock);
    int exists = find_client(client_id) >= 0;
    pthread_mutex_unlock(&lock);
    return exists;
}

void SendDataToTCPClientByID(uint32_t client_id, const unsigned char *bytes, int len)
{
    pthread_mutex_lock(&lock);
    int index = find_client(client_id);
    if (index >= 0)
        send(clients[index].fd, bytes, len, MSG_NOSIGNAL);
    pthread_mutex_unlock(&lock);
}

int PollTCPServer(uint32_t *client_id, unsigned char *buffer, int *len)
{
    pthread_mutex_lock(&lock);
    struct message *m = queue_head;
    if (m == NULL) {
        pthread_mutex_unlock(&lock);
        return 0;
    }
    queue_head = m->next;
    if (queue_head == NULL)
        queue_tail = NULL;
    pthread_mutex_unlock(&lock);

    int copied = m->len < *len ? m->len : *len;
    memcpy(buffer, m->data, copied);
    *client_id = m->client_id;
    *len = copied;
    free(m);
    return 1;
}

int PollTCPServerCurrDisConnClients(uint32_t *first_id, int *count)
{
    pthread_mutex_lock(&lock);
    int n = disconnected_count < MAX_DISCONNECTS_PER_POLL ? disconnected_count : MAX_DISCONNECTS_PER_POLL;
    memcpy(first_id, disconnected, n * sizeof *first_id);
    disconnected_count -= n;
    memmove(disconnected, disconnected + n, disconnected_count * sizeof *disconnected);
    pthread_mutex_unlock(&lock);
    *count = n;
    return n > 0;
}
